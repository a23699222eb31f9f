using System;
using System.Globalization;
using System.IO;
using PELTENOR.LegacyCOM.Interop.QWRep60;

namespace PELTENOR.LegacyCOM.Interop.QWAccess60
{
    /// <summary>
    /// Provides extension helpers to derive related Supervisor/QuickWEB configuration file paths.
    /// </summary>
    public static class QWFileExtensions
    {
        private const string APPLICATION_TEMPLATE = "QWT";
        private const string VIEW_CONFIGURATION = "QVM";
        private const string VIEW_TEMPLATE = "V";
        private const string NORMALIZED_DATETIME_FORMAT = "yyyy-MM-dd HH:mm:ss";
        private const string NORMALIZED_DATEFORMAT = "yyyy-MM-dd";
        private const string NORMALIZED_TIMEFORMAT = "HH:mm:ss";
        /// <summary>
        /// Variable slots on a logsheet row: 1 holds the date and 2 holds the time.
        /// </summary>
        private const int LOGSHEET_DATE_VARIABLE_POSITION = 1;
        private const int LOGSHEET_TIME_VARIABLE_POSITION = 2;

        /// <summary>
        /// Parses a <c>yyyy-MM-dd HH:mm:ss</c> timestamp interpreted in local machine
        /// time and converts it to UTC. Handles DST transitions safely.
        /// </summary>
        /// <param name="value">The local timestamp to parse.</param>
        /// <param name="utc">The resulting UTC <see cref="DateTime"/>.</param>
        /// <param name="error">A diagnostic message when the call returns false.</param>
        /// <returns><c>true</c> when successfully parsed; otherwise <c>false</c>.</returns>
        public static bool TryParseLocalNormalizedDateTimeToUtc(
            this string value,
            out DateTime utc,
            out string error)
        {
            utc = default;
            error = string.Empty;

            if (!value.TryParseNormalizedDateTime(out var local))
            {
                error = "timestamp is not in the expected format 'yyyy-MM-dd HH:mm:ss'";
                return false;
            }

            // Unspecified kind makes the zone checks and the conversion treat the value as
            // wall-clock time in localZone.
            var unspecifiedLocal = DateTime.SpecifyKind(
                local,
                DateTimeKind.Unspecified);

            var localZone = TimeZoneInfo.Local;

            // Rejecting gap times and ambiguous times keeps the conversion from silently picking
            // an offset.
            if (localZone.IsInvalidTime(unspecifiedLocal))
            {
                error = "timestamp falls in a daylight-saving gap and does not exist in local time";
                return false;
            }

            if (localZone.IsAmbiguousTime(unspecifiedLocal))
            {
                error = "timestamp is ambiguous in local time due to daylight-saving transition";
                return false;
            }

            utc = TimeZoneInfo.ConvertTimeToUtc(
                unspecifiedLocal,
                localZone);

            return true;
        }

        /// <summary>
        /// Resolves the logsheet row timestamp (Data + Hora) at the specified position.
        /// </summary>
        /// <param name="repository">Repository wrapper.</param>
        /// <param name="position">Logsheet position.</param>
        /// <param name="recordDateTime">
        /// Parsed date and time of the logsheet row.
        /// </param>
        /// <returns>True when parsing succeeds.</returns>
        public static bool TryGetRecordDateTimeAtPosition(
            this QWRepositoryWrapper repository,
            int position,
            out DateTime recordDateTime)
        {
            // The repository's formats are shared state; they are restored in finally even if
            // reading throws.
            string previousDateFormat = repository.DateFormat;
            string previousTimeFormat = repository.TimeFormat;

            try
            {
                repository.DateFormat = NORMALIZED_DATEFORMAT;
                repository.TimeFormat = NORMALIZED_TIMEFORMAT;

                string dateText = repository.GetFormattedValueForVariableAtPosition(position, LOGSHEET_DATE_VARIABLE_POSITION);
                string timeText = repository.GetFormattedValueForVariableAtPosition(position, LOGSHEET_TIME_VARIABLE_POSITION);

                // With the normalized formats the result looks like "2020-01-31 13:05:00", the
                // only shape TryParseNormalizedDateTime accepts.
                string timestamp = dateText + " " + timeText;

                return timestamp.TryParseNormalizedDateTime(out recordDateTime);
            }
            finally
            {
                repository.DateFormat = previousDateFormat;
                repository.TimeFormat = previousTimeFormat;
            }
        }

        /// <summary>
        /// Parses a date/time string using the normalized repository format.
        /// </summary>
        /// <param name="normalizedDateTime">Date and time text.</param>
        /// <param name="result">Parsed DateTime.</param>
        /// <returns>True when parsing succeeds.</returns>
        public static bool TryParseNormalizedDateTime(
            this string normalizedDateTime,
            out DateTime result)
        {
            result = default;

            if (string.IsNullOrWhiteSpace(normalizedDateTime))
                return false;

            return DateTime.TryParseExact(
                normalizedDateTime,
                NORMALIZED_DATETIME_FORMAT,
                CultureInfo.InvariantCulture,
                DateTimeStyles.None,
                out result);
        }

        /// <summary>
        /// Formats a DateTime using the normalized API format.
        /// </summary>
        /// <param name="value">DateTime value.</param>
        /// <returns>String formatted as yyyy-MM-dd HH:mm:ss.</returns>
        public static string ToNormalizedDateTimeString(this DateTime value)
        {
            return value.ToString(
                NORMALIZED_DATETIME_FORMAT,
                CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Derives the application template file path (.QWT/.QWT6) from a view template (.V{ViewId}, .QVM6.V{ViewId}), view configuration (.QVM/.QVM6), or (.QWT/.QWT6) file path.
        /// </summary>
        /// <param name="baseFilePath">Another file path related to the model.</param>
        /// <returns>
        /// The computed application template file path.
        /// If the input path is already a model file, the same path is returned.
        /// </returns>
        public static string ToApplicationTemplateFilePath(this string baseFilePath)
        {
            if (string.IsNullOrWhiteSpace(baseFilePath))
                return null;

            // GetExtension returns only the last segment, so "m.QVM6.V3" yields ".V3".
            var currentExtension = Path.GetExtension(baseFilePath);
            if (currentExtension == null)
                return null;

            // Already the model file
            if (currentExtension.Equals(".QWT", StringComparison.OrdinalIgnoreCase) ||
                currentExtension.Equals(".QWT6", StringComparison.OrdinalIgnoreCase))
                return baseFilePath;

            // Derive from related files

            var index = baseFilePath.IndexOf(".QVM6.", StringComparison.OrdinalIgnoreCase);
            // This handles view templates of the QVM6 kind: "m.QVM6.V3" becomes "m.QWT6". It must
            // run before the extension checks, because ".V3" has no '6'.
            if (index > -1)
            {
                return baseFilePath.Substring(0, index) + ".QWT6";
            }
            else
            {
                // Any other extension ending in '6' maps to the 6 variant. A view id ending in
                // 6, as in "m.V16", is a plain view template and does not match.
                if (currentExtension.EndsWith("6", StringComparison.OrdinalIgnoreCase) &&
                    !currentExtension.StartsWith($".{VIEW_TEMPLATE}", StringComparison.OrdinalIgnoreCase))
                {
                    return Path.ChangeExtension(baseFilePath, ".QWT6");
                }

                // ChangeExtension replaces only the last segment, so "m.V3" becomes "m.QWT".
                return Path.ChangeExtension(baseFilePath, ".QWT");
            }
        }

        /// <summary>
        /// Derives the view template file path (.V{ViewId}, .QVM6.V{ViewId}) from the application template file (.QWT/.QWT6), view configuration (.QVM/.QVM6), or view template (.V{ViewId}, .QVM6.V{ViewId}) path.
        /// </summary>
        /// <param name="baseFilePath">Another file path related to the model.</param>
        /// <param name="viewId">The view id.</param>
        /// <returns>
        /// The computed view template file path,
        /// or null when the path is invalid.
        /// </returns>
        public static string ToViewTemplateFilePath(this string baseFilePath, int viewId)
        {
            if (string.IsNullOrWhiteSpace(baseFilePath))
                return null;

            var currentExtension = Path.GetExtension(baseFilePath);
            if (currentExtension == null)
                return null;

            // Already the view template file
            if (currentExtension.Equals($".{VIEW_TEMPLATE}{viewId}", StringComparison.OrdinalIgnoreCase))
                return baseFilePath;

            // Derive from related files

            if (currentExtension.EndsWith("6", StringComparison.OrdinalIgnoreCase) &&
                !currentExtension.StartsWith($".{VIEW_TEMPLATE}", StringComparison.OrdinalIgnoreCase))
            {
                // For example, "m.QWT6" with view 2 becomes "m.QVM6.V2". View templates such as
                // "m.QVM6.V6" only have their id swapped below.
                return Path.ChangeExtension(
                    baseFilePath,
                    $".{VIEW_CONFIGURATION}6.{VIEW_TEMPLATE}{viewId}");
            }

            // Plain files become "m.V2"; from another view template the id is swapped, so "m.V1"
            // becomes "m.V2".
            return Path.ChangeExtension(
                baseFilePath,
                $".{VIEW_TEMPLATE}{viewId}");
        }

        /// <summary>
        /// Returns true if the file path is Supervisor view_configuration file.
        /// </summary>
        public static bool IsViewConfigurationFile(this string filePath)
        {
            if (string.IsNullOrWhiteSpace(filePath))
                return false;

            var currentExtension = Path.GetExtension(filePath);
            if (currentExtension is null)
                return false;

            return
                currentExtension.Equals(".QVM", StringComparison.OrdinalIgnoreCase) ||
                currentExtension.Equals(".QVM6", StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Derives the view configuration file path (.QVM/.QVM6) from the application template file (.QWT/.QWT6), view configuration (.QVM/.QVM6), or view template (.V{ViewId}, .QVM6.V{ViewId}) path.
        /// </summary>
        /// <param name="baseFilePath">Another file path related to the model.</param>
        /// <returns>
        /// The computed view configuration file path.
        /// or null when the path is invalid.
        /// </returns>
        public static string ToViewConfigurationFilePath(this string baseFilePath)
        {
            if (string.IsNullOrWhiteSpace(baseFilePath))
                return null;

            var currentExtension = Path.GetExtension(baseFilePath);
            if (currentExtension is null)
                return null;

            // Already the view_configuration file
            if (IsViewConfigurationFile(baseFilePath))
                return baseFilePath;

            // Derive from related files
            var index = baseFilePath.IndexOf(".QVM6.", StringComparison.OrdinalIgnoreCase);
            if (index > -1)
                return baseFilePath.Substring(0, index) + ".QVM6";

            if (currentExtension.EndsWith("6", StringComparison.OrdinalIgnoreCase) &&
                !currentExtension.StartsWith($".{VIEW_TEMPLATE}", StringComparison.OrdinalIgnoreCase))
            {
                return Path.ChangeExtension(baseFilePath, ".QVM6");
            }

            // "m.V3" yields "m.QVM" here, because only the last segment ".V3" is
            // replaced.
            return Path.ChangeExtension(baseFilePath, ".QVM");
        }
    }
}
