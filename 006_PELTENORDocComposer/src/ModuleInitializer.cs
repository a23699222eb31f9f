using System.Runtime.CompilerServices;
using Syncfusion.Licensing;

namespace PELTENOR.DocComposer;

internal static class ModuleInitializer
{
    /// <summary>
    /// Runs once per process, on the first call to Initialize.
    /// </summary>
    static ModuleInitializer()
    {
        SyncfusionLicenseProvider.RegisterLicense("YOUR-SYNCFUSION-LICENSE-KEY");
    }

    internal static void Initialize()
    {
        // This forces the static constructor above to run
    }
}
