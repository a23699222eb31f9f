// Stands in for the QW.License library (LicenseClient). There is no licence server here and none is
// looked for: discovery finds no address.
namespace QW.License
{
    public class LicenseClient
    {
        /// <summary>The address of a licence server, or "" when none is found: here always "".</summary>
        public string AutoDiscoverLicenseServerAddress() => "";
    }
}
