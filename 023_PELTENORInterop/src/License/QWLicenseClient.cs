/*
 * Forwards each COM call to a newly created LicenseClient and returns its discovered address
 * string unchanged.
 */
using System.Runtime.InteropServices;
using QW.License;

namespace PELTENOR.Interop.License
{
    [ComVisible(true)]
    [Guid("D11EF66E-F493-4299-8F01-6CC39B733694")]
    [ClassInterface(ClassInterfaceType.None)]
    public class QWLicenseClient : IQWLicenseClient
    {
        public string AutoDiscoverLicenseServerAddress()
        {
            return new LicenseClient().AutoDiscoverLicenseServerAddress();
        }
    }
}
