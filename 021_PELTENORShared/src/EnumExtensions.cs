using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace PELTENOR.Shared
{
    public static class EnumExtensions
    {
        public static IEnumerable<string> GetFlagValues<T>(this T value, params T[] noFlagsValue) where T : struct, Enum
            => GetFlagValues(value, null, noFlagsValue);

        /// <summary>
        /// The labels of the single-bit members set in value (None, All and other combined members
        /// are not listed). When none is set, the label of noFlagsValue is the one entry (or none
        /// without it). getLabel defaults to the member name with '_' as spaces.
        /// </summary>
        public static IEnumerable<string> GetFlagValues<T>(this T value, Func<T, string> getLabel, params T[] noFlagsValue) where T : struct, Enum
        {
            getLabel = getLabel ?? (flag => flag.ToString().Replace('_', ' '));
            var bits = Convert.ToInt64(value);
            var labels = Enum.GetValues(typeof(T)).Cast<T>()
                .Where(flag => !noFlagsValue.Contains(flag))
                .Select(flag => new { flag, bit = Convert.ToInt64(flag) })
                .Where(f => f.bit != 0 && (f.bit & (f.bit - 1)) == 0 && (bits & f.bit) == f.bit)
                .Select(f => getLabel(f.flag))
                .ToList();

            return labels.Count == 0 ? noFlagsValue.Select(getLabel).ToList() : labels;
        }
    }

    public static class SecurityFlagsExtensions
    {
        /// <summary>
        /// The permission's name in words ("AcknowledgeAlarm" gives "Acknowledge Alarm"); the
        /// stand-in for no permission reads "None".
        /// </summary>
        public static string GetPermissionLabel(this SecurityPermissionFlags flag)
            => flag == SecurityPermissionFlags.Should_Show_If_No_Flags_Are_Set
                ? SecurityPermissionFlags.None.ToString()
                : Regex.Replace(flag.ToString(), "(?<=[a-z])(?=[A-Z])", " ");
    }
}
