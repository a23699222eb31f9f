/*
 * Translates grid column names into the field names the core audit log queries sort and filter by,
 * with one lookup table per audit log view. The tables are built once in the static initializer.
 * GetQueryFieldOrThrow resolves a view and a column name in two steps and throws, rather than
 * returning null, when either is unknown. Column names are matched case-insensitively. The query
 * names chosen here drive later handling in the grid state builder: dates on names ending in Utc
 * are converted to UTC, and IsSuccessful gets boolean handling.
 */
using System;
using System.Collections.Generic;

namespace PELTENOR.UI.WinForms.Features.AuditLogs
{
    internal static class AuditLogUiFieldMappings
    {
        /// <summary>
        /// Keyed by view; a view missing from this dictionary makes every lookup for it throw
        /// NotSupportedException.
        /// </summary>
        private static readonly IReadOnlyDictionary<AuditLogView, IReadOnlyDictionary<string, string>> _queryFieldMap =
            new Dictionary<AuditLogView, IReadOnlyDictionary<string, string>>
            {
                [AuditLogView.UsersChanges] = BuildUsersChangesMap(),
                [AuditLogView.UsersLogins] = BuildUsersLoginsMap(),
                [AuditLogView.ReportDocumentsChanges] = BuildReportDocumentChangesMap(),
                [AuditLogView.ReportDocumentsRuns] = BuildReportDocumentRunsMap()
            };

        /// <summary>
        /// Example: (UsersLogins, "successful") returns "IsSuccessful" because the inner maps
        /// ignore case. A null or blank name throws ArgumentException. An unmapped column throws
        /// NotSupportedException naming the view and the column, so a single unmapped sorted or
        /// filtered column stops the whole sort or filter build.
        /// </summary>
        public static string GetQueryFieldOrThrow(AuditLogView view, string uiField)
        {
            if (string.IsNullOrWhiteSpace(uiField))
                throw new ArgumentException(Resources.UIFieldNameIsRequired, nameof(uiField));

            if (!_queryFieldMap.TryGetValue(view, out IReadOnlyDictionary<string, string> fields))
                throw new NotSupportedException(
                    ResourceFormats.UnsupportedAuditLogView(view.ToString()));

            if (!fields.TryGetValue(uiField, out string queryField))
                throw new NotSupportedException(
                    ResourceFormats.UnsupportedFieldForAuditLogView(view.ToString(), uiField));

            return queryField;
        }

        private static IReadOnlyDictionary<string, string> BuildUsersChangesMap()
        {
            // Both timestamp columns map to names ending in Utc; every other key maps to itself.
            return new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
            {
                ["EntryCreatedAt"] = "CreatedAtUtc",
                ["EventOccurredAt"] = "OccurredAtUtc",
                ["ChangeId"] = "ChangeId",
                ["ChangeType"] = "ChangeType",
                ["TargetUserName"] = "TargetUserName",
                ["TargetUserId"] = "TargetUserId",
                ["FieldName"] = "FieldName",
                ["OldValue"] = "OldValue",
                ["NewValue"] = "NewValue",
                ["ActorUserName"] = "ActorUserName",
                ["MachineName"] = "MachineName",
                ["Source"] = "Source"
            };
        }

        private static IReadOnlyDictionary<string, string> BuildUsersLoginsMap()
        {
            // Successful is the one column whose query name differs from its own, and IsSuccessful
            // is the name the grid state builder checks for boolean filters.
            return new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
            {
                ["EntryCreatedAt"] = "CreatedAtUtc",
                ["EventOccurredAt"] = "OccurredAtUtc",
                ["AuthenticationType"] = "AuthenticationType",
                ["Application"] = "Application",
                ["ApplicationPath"] = "ApplicationPath",
                ["ViewName"] = "ViewName",
                ["TargetUserName"] = "TargetUserName",
                ["TargetUserId"] = "TargetUserId",
                ["Successful"] = "IsSuccessful",
                ["FailureReason"] = "FailureReason",
                ["MachineName"] = "MachineName",
                ["Source"] = "Source"
            };
        }

        private static IReadOnlyDictionary<string, string> BuildReportDocumentChangesMap()
        {
            // This map has no ChangeId or ActorUserName key, though ReportChangeAuditLogView has
            // both properties, so sorting or filtering on either column throws.
            return new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
            {
                ["EntryCreatedAt"] = "CreatedAtUtc",
                ["EventOccurredAt"] = "OccurredAtUtc",
                ["Application"] = "Application",
                ["ApplicationPath"] = "ApplicationPath",
                ["DocumentId"] = "DocumentId",
                ["ChangeType"] = "ChangeType",
                ["SourceDocumentName"] = "SourceDocumentName",
                ["DocumentEntity"] = "DocumentEntity",
                ["MachineName"] = "MachineName",
                ["Source"] = "Source"
            };
        }

        private static IReadOnlyDictionary<string, string> BuildReportDocumentRunsMap()
        {
            // There is no ActorUserName key here, though ReportDocumentRunAuditLogView has that
            // property, so sorting or filtering on it throws.
            return new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
            {
                ["EntryCreatedAt"] = "CreatedAtUtc",
                ["EventOccurredAt"] = "OccurredAtUtc",
                ["Application"] = "Application",
                ["ApplicationPath"] = "ApplicationPath",
                ["ViewName"] = "ViewName",
                ["RunId"] = "RunId",
                ["DocumentId"] = "DocumentId",
                ["SourceDocumentName"] = "SourceDocumentName",
                ["SourceTemplatePath"] = "SourceTemplatePath",
                ["OutputDocumentPath"] = "OutputDocumentPath",
                ["OutputDocumentFileHash"] = "OutputDocumentFileHash",
                ["MachineName"] = "MachineName",
                ["Source"] = "Source"
            };
        }
    }
}
