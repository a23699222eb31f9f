/*
 * Builds user-facing audit-log messages by filling the placeholders of format strings from
 * Resources, giving call sites typed parameters instead of raw format calls. Because string.Format
 * is called without a provider, numbers are formatted in the current culture.
 */
namespace PELTENOR.UI.WinForms.Features.AuditLogs
{
    internal static class ResourceFormats
    {
        public static string UnsupportedAuditLogView(string view)
            => string.Format(Resources.UnsupportedAuditLogView, view);

        public static string UnsupportedFieldForAuditLogView(string view, string field)
            => string.Format(Resources.UnsupportedFieldForAuditLogView, view, field);

        public static string UnsupportedFilterOperator(string operatorName)
            => string.Format(Resources.UnsupportedFilterOperator, operatorName);

        public static string LoadingAllRecordsMayTakeTime(int recordCount)
            => string.Format(Resources.LoadingAllRecordsMayTakeTime, recordCount);

        /// <summary>
        /// Arguments fill placeholders in parameter order: recordCount becomes {0} and totalCount
        /// becomes {1}, e.g. 50 and 200.
        /// </summary>
        public static string LoadedNumberOfRecords(int recordCount, int totalCount)
            => string.Format(Resources.LoadedNumberOfRecords, recordCount, totalCount);

        public static string ShowingNumberOfRecords(int recordCount, int totalCount)
            => string.Format(Resources.ShowingNumberOfRecords, recordCount, totalCount);

        /// <summary>
        /// Here the total comes first: totalCount becomes {0} and loadedCount becomes {1}, the
        /// reverse of the record-count pairs above.
        /// </summary>
        public static string ExportAllRecordsMayTakeTime(int totalCount, int loadedCount)
            => string.Format(Resources.ExportAllRecordsMayTakeTime, totalCount, loadedCount);

        public static string ExportCompleted(int recordCount, string filePath)
            => string.Format(Resources.ExportCompleted, recordCount, filePath);

        public static string ExportCompletedDialog(string filePath)
            => string.Format(Resources.ExportCompletedDialog, filePath);

        public static string MigrationOfUserHistoriesToAuditLogsFailed(string errorMessage)
            => string.Format(Resources.MigrationOfUserHistoriesToAuditLogsFailed, errorMessage);
    }
}
