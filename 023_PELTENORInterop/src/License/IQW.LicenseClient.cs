/*
 * Exposes license server auto-discovery to late-bound COM callers through a single dispatch
 * method.
 */
using System.Runtime.InteropServices;

namespace PELTENOR.Interop.License
{
    [ComVisible(true)]
    [Guid("EA1F9AF8-1F08-4CCD-BFA6-3F2EEC9972B1")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IQWLicenseClient
    {
        [DispId(1)]
        [ComVisible(true)]
        string AutoDiscoverLicenseServerAddress();
    }
}
