/*
 * Classifies a zone string as a range rule when it starts with "R-" in any case, so "r-3"
 * qualifies while null, blank text and "3-R" do not.
 */
using System;

namespace PELTENOR.LegacyCOM.Interop.QWRep60
{
    public static class QWRulesExtensions
    {
        public static bool IsRangeRule(this string zone)
        {
            if (string.IsNullOrWhiteSpace(zone))
            {
                return false;
            }

            if (zone.StartsWith("R-", StringComparison.OrdinalIgnoreCase))
            {
                return true;
            }

            return false;
        }
    }
}
