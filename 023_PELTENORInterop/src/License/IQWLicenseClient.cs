using System.Runtime.InteropServices;

namespace PELTENOR.Interop.License;

/// <summary>
/// Client interface for license-related operations.
/// </summary>
[ComVisible(true)]
[Guid("2E464A92-F020-4D25-88E2-AA1B12140CBA")]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface IQWLicenseClient
{
    /// <summary>
    /// Automatically discovers the license server address on the network.
    /// </summary>
    /// <returns>
    /// The license server address (e.g., "192.168.1.100" or "localhost"), 
    /// or an empty string if no server is found.
    /// </returns>
    string AutoDiscoverLicenseServerAddress();
}
