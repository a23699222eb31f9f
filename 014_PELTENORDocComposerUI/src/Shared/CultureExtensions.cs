using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace PELTENOR.Shared
{
    /// <summary>
    /// A culture as the regional-settings lists show it: Name is stored ("en-US"), DisplayName is
    /// shown ("English (United States) [en-US]").
    /// </summary>
    internal sealed class CultureOption
    {
        public string Name { get; set; }
        public string DisplayName { get; set; }
    }

    internal static class CultureExtensions
    {
        /// <summary>
        /// The specific cultures of this machine, sorted by display name.
        /// </summary>
        public static List<CultureOption> GetCultureOptions()
        {
            return CultureInfo.GetCultures(CultureTypes.SpecificCultures)
                .Select(c => new CultureOption { Name = c.Name, DisplayName = $"{c.DisplayName} [{c.Name}]" })
                .OrderBy(c => c.DisplayName)
                .ToList();
        }
    }
}
