/*
 * Turns a grid-level audit log request into one of four core audit log queries, chosen by the
 * requested view, and reshapes the returned rows into display objects for the WinForms grid. Get
 * switches on View. Each private Get* method maps the request with MapFromAuditLogUiQueryRequest,
 * runs its query, converts each row's two timestamps from UTC to local time and copies the
 * remaining fields. CreateResult then wraps the rows with the total count and the paging values
 * taken from the request. The two user views clear ApplicationFilePath on the caller's request
 * before mapping, so the call changes the request object.
 */
using System;
using System.Linq;
using PELTENOR.Core.Features.AuditLogs.Queries;

namespace PELTENOR.UI.WinForms.Features.AuditLogs
{
    internal sealed class AuditLogUiCoordinator
    {
        /// <summary>
        /// Returns the result through the non-generic interface so callers can handle all four row
        /// types alike. A View value with no case throws NotSupportedException with a formatted
        /// resource message rather than returning an empty result.
        /// </summary>
        public IAuditLogUiQueryResult Get(AuditLogUiQueryRequest request)
        {
            if (request is null)
                throw new ArgumentNullException(nameof(request));

            switch (request.View)
            {
                case AuditLogView.UsersChanges:
                    return GetUserChanges(request);

                case AuditLogView.UsersLogins:
                    return GetUserLogins(request);

                case AuditLogView.ReportDocumentsChanges:
                    return GetReportDocumentChanges(request);

                case AuditLogView.ReportDocumentsRuns:
                    return GetReportDocumentRuns(request);

                default:
                    throw new NotSupportedException(
                        ResourceFormats.UnsupportedAuditLogView(request.View.ToString()));
            }
        }

        /// <summary>
        /// Copies paging, sorts, filters and path into the core request. Null Sorts or Filters
        /// become empty arrays so the query receives no null lists, while PageNumber and PageSize
        /// are passed on unchecked.
        /// </summary>
        private static AuditLogQueryRequest MapFromAuditLogUiQueryRequest(AuditLogUiQueryRequest request)
        {
            if (request is null)
                throw new ArgumentNullException(nameof(request));

            return new AuditLogQueryRequest
            {
                PageNumber = request.PageNumber,
                PageSize = request.PageSize,
                Sorts = request.Sorts ?? Array.Empty<AuditLogSortDescriptor>(),
                Filters = request.Filters ?? Array.Empty<AuditLogFilterDescriptor>(),
                ApplicationFilePath = request.ApplicationFilePath
            };
        }

        private static AuditLogUiQueryResult<UserChangeAuditLogView> GetUserChanges(AuditLogUiQueryRequest request)
        {
            // Clears the path on the caller's own request object before mapping, so the
            // user-change query gets no path and the request still holds null after the call.
            request.ApplicationFilePath = null;

            AuditLogQueryRequest queryRequest = MapFromAuditLogUiQueryRequest(request);

            AuditLogQueryResponse<UserChangeAuditLogRow> response =
                new GetUserAuditLogsQuery().Get(queryRequest);

            return CreateResult(
                response.Rows.Select(x => new UserChangeAuditLogView
                {
                    EntryCreatedAt     = ConvertUtcToLocal(x.EntryCreatedAt),
                    EventOccurredAt    = ConvertUtcToLocal(x.EventOccurredAt),
                    ChangeId           = x.ChangeId,
                    ChangeType         = x.ChangeType,
                    TargetUserName     = x.TargetUserName,
                    TargetUserId       = x.TargetUserId,
                    FieldName          = x.FieldName,
                    OldValue           = x.OldValue,
                    NewValue           = x.NewValue,
                    ActorUserName      = x.ActorUserName,
                    MachineName        = x.MachineName,
                    Source             = x.Source
                }),
                response.TotalCount,
                request);
        }

        private static AuditLogUiQueryResult<UserLoginAuditLogView> GetUserLogins(AuditLogUiQueryRequest request)
        {
            // As in GetUserChanges, the path is cleared on the caller's request, so the login
            // query gets none.
            request.ApplicationFilePath = null;

            AuditLogQueryRequest queryRequest = MapFromAuditLogUiQueryRequest(request);

            AuditLogQueryResponse<UserLoginAuditLogRow> response =
                new GetAuthenticationAuditLogsQuery().Get(queryRequest);

            // The Successful flag becomes the localized Resources.Yes or Resources.No text; the
            // grid state builder turns those same strings back into True or False when a user
            // filters that column.
            return CreateResult(
                response.Rows.Select(x => new UserLoginAuditLogView
                {
                    EntryCreatedAt     = ConvertUtcToLocal(x.EntryCreatedAt),
                    EventOccurredAt    = ConvertUtcToLocal(x.EventOccurredAt),
                    AuthenticationType = x.AuthenticationType,
                    Application        = x.Application,
                    ApplicationPath    = x.ApplicationPath,
                    ViewName           = x.ViewName,
                    TargetUserName     = x.TargetUserName,
                    TargetUserId       = x.TargetUserId,
                    Successful         = x.Successful ? Resources.Yes : Resources.No,
                    FailureReason      = x.FailureReason,
                    MachineName        = x.MachineName,
                    Source             = x.Source
                }),
                response.TotalCount,
                request);
        }

        private static AuditLogUiQueryResult<ReportChangeAuditLogView> GetReportDocumentChanges(
            AuditLogUiQueryRequest request)
        {
            // Unlike the user views, the report views keep ApplicationFilePath, so a path set by
            // the caller reaches the document query.
            AuditLogQueryRequest queryRequest = MapFromAuditLogUiQueryRequest(request);

            AuditLogQueryResponse<ReportChangeAuditLogRow> response =
                new GetDocumentAuditLogsQuery().Get(queryRequest);

            return CreateResult(
                response.Rows.Select(x => new ReportChangeAuditLogView
                {
                    EntryCreatedAt      = ConvertUtcToLocal(x.EntryCreatedAt),
                    EventOccurredAt     = ConvertUtcToLocal(x.EventOccurredAt),
                    Application         = x.Application,
                    ApplicationPath     = x.ApplicationPath,
                    DocumentId          = x.DocumentId,
                    ChangeId            = x.ChangeId,
                    ChangeType          = x.ChangeType,
                    SourceDocumentName  = x.SourceDocumentName,
                    DocumentEntity      = x.DocumentEntity,
                    ActorUserName       = x.ActorUserName,
                    MachineName         = x.MachineName,
                    Source              = x.Source
                }),
                response.TotalCount,
                request);
        }

        private static AuditLogUiQueryResult<ReportDocumentRunAuditLogView> GetReportDocumentRuns(
            AuditLogUiQueryRequest request)
        {
            AuditLogQueryRequest queryRequest = MapFromAuditLogUiQueryRequest(request);

            AuditLogQueryResponse<ReportDocumentRunAuditLogRow> response =
                new GetDocumentRunAuditLogsQuery().Get(queryRequest);

            return CreateResult(
                response.Rows.Select(x => new ReportDocumentRunAuditLogView
                {
                    EntryCreatedAt      = ConvertUtcToLocal(x.EntryCreatedAt),
                    EventOccurredAt     = ConvertUtcToLocal(x.EventOccurredAt),
                    Application         = x.Application,
                    ApplicationPath     = x.ApplicationPath,
                    ViewName            = x.ViewName,
                    RunId               = x.RunId,
                    DocumentId          = x.DocumentId,
                    SourceDocumentName  = x.SourceDocumentName,
                    SourceTemplatePath  = x.SourceTemplatePath,
                    OutputDocumentPath  = x.OutputDocumentPath,
                    OutputDocumentFileHash = x.OutputDocumentFileHash,
                    ActorUserName       = x.ActorUserName,
                    MachineName         = x.MachineName,
                    Source              = x.Source
                }),
                response.TotalCount,
                request);
        }

        /// <summary>
        /// Turns stored timestamps into local time for display. Local values pass through.
        /// Unspecified values are taken as UTC, so 12:00 Unspecified shown in a UTC+2 zone becomes
        /// 14:00 Local. Utc values are converted directly. The grid state builder does the reverse
        /// for filter values on fields ending in Utc.
        /// </summary>
        private static DateTime ConvertUtcToLocal(DateTime value)
        {
            if (value.Kind == DateTimeKind.Local)
                return value;

            if (value.Kind == DateTimeKind.Unspecified)
                return
                    DateTime
                        .SpecifyKind(value, DateTimeKind.Utc)
                        .ToLocalTime();

            return value.ToLocalTime();
        }

        /// <summary>
        /// ToList runs the lazy Select once here, so every row is mapped before the result leaves
        /// the coordinator. PageNumber and PageSize echo the request rather than the response, and
        /// TotalCount is the query's count, not the number of rows in this page.
        /// </summary>
        private static AuditLogUiQueryResult<TRow> CreateResult<TRow>(
            System.Collections.Generic.IEnumerable<TRow> rows,
            int totalCount,
            AuditLogUiQueryRequest request)
        {
            return new AuditLogUiQueryResult<TRow>
            {
                Rows = rows.ToList(),
                TotalCount = totalCount,
                PageNumber = request.PageNumber,
                PageSize = request.PageSize
            };
        }
    }
}
