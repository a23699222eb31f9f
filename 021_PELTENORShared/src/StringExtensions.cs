using System;
using System.Globalization;
using System.IO;
using System.Text.RegularExpressions;

namespace PELTENOR.Shared
{
    public static class StringExtensions
    {
        public static string ReplaceIgnoreCase(this string str, string oldValue, string newValue)
        {
            oldValue = oldValue ?? string.Empty;
            newValue = newValue ?? string.Empty;
            return Regex.Replace(str, oldValue, newValue, RegexOptions.IgnoreCase);
        }

        /// <summary>
        /// A stored limit such as "12.3456 (Calculated)" with its number rounded to the field's
        /// decimals ("12.35 (Calculated)"); text without a leading number stays as it is, null gives "".
        /// </summary>
        public static string FormatLimitString(this string limitValue, int decimals)
        {
            if (string.IsNullOrWhiteSpace(limitValue))
                return string.Empty;

            var space = limitValue.IndexOf(' ');
            var number = space < 0 ? limitValue : limitValue.Substring(0, space);
            if (!number.TryParseDouble(out var value))
                return limitValue;

            return value.ToString("F" + Math.Max(0, decimals), CultureInfo.CurrentCulture) + (space < 0 ? string.Empty : limitValue.Substring(space));
        }

        /// <summary>
        /// Sets the last-write time of the application's data file (Plant.QWT gives Plant.QWD,
        /// Plant.QWT6 gives Plant.QWD6) to now, so that watchers of the file see a change.
        /// </summary>
        public static void TouchApplicationDataFile(this string applicationFilePath)
        {
            var suffix = Path.GetExtension(applicationFilePath).EndsWith("6") ? "6" : string.Empty;
            var dataFilePath = Path.ChangeExtension(applicationFilePath, ".QWD" + suffix);
            if (File.Exists(dataFilePath))
                File.SetLastWriteTimeUtc(dataFilePath, DateTime.UtcNow);
        }
    }
}
