using Microsoft.EntityFrameworkCore;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using PELTENOR.Core.Configuration.Options;
using PELTENOR.Core.Data;
using PELTENOR.Data;
using PELTENOR.Data.AuditLogModels;
using PELTENOR.Logging;

namespace PELTENOR.Core.Features.AuditLogs.Queries
{
    /// <summary>
    /// Retrieves a paged set of authentication audit log entries.
    /// </summary>
    public sealed class GetAuthenticationAuditLogsQuery
    {
        /// <summary>
        /// This logger is used only to record how long Get takes.
        /// </summary>
        private readonly QWLogger _timingLogger = new QWLogger(typeof(GetAuthenticationAuditLogsQuery), log4NetOnly: true);

        /// <summary>
        /// Executes the query and returns the matching page of authentication audit rows
        /// along with the total filtered count.
        /// </summary>
        /// <param name="request">
        /// Contains pagination, filter, and sort settings.
        /// Column names are matched case-insensitively against the supported property map.
        /// </param>
        /// <returns>
        /// A response containing the matching audit rows and total row count before paging is applied.
        /// </returns>
        /// <example>
        /// new AuditLogQueryRequest
        /// {
        ///     Page = 1,
        ///     PageSize = 50,
        ///     Filters = new List&lt;AuditLogFilterDescriptor&gt;
        ///     {
        ///         new AuditLogFilterDescriptor { Column = "TargetUserName", Value = "sample.user" }
        ///     }
        /// }
        /// </example>
        public AuditLogQueryResponse<UserLoginAuditLogRow> Get(AuditLogQueryRequest request)
        {
            // The whole query runs inside the timer, so the logged duration covers configuration,
            // the count query and the page query.
            return new ExecutionTimer(_timingLogger, "Get").Using(logger =>
            {
                // GetPaging turns the request's page settings into the number of rows to skip and
                // the page size, and both are used by Skip and Take below.
                AuditLogQueryComposer.GetPaging(request, out int paging, out int pageSize);

                var options = (SharedConfigOptions.Create().Connections);

                // The context is disposed when this block ends, so the query, including ToList,
                // must run to completion inside it. Returning the unexecuted query would fail once
                // the context is gone.
                using (QWAuditLogsDbContext db = QWDbContextFactory.CreateAuditLog(options, true, true))
                {
                    // AsNoTracking is used because the rows are only read and projected, so the
                    // context does not need to track changes to them.
                    var query = db.AuthenticationAuditLogs.AsNoTracking();
                    query = AuditLogQueryComposer.ApplyFilters(query, request.Filters, _filterMap);

                    // The count is taken after filtering but before sorting and paging, so
                    // TotalCount reflects every matching entry, not just the rows on this page.
                    int totalCount = query.Count();

                    // ThenByDescending on Id makes the order deterministic when sort keys tie, so
                    // Skip and Take do not repeat or drop rows between pages. When no sort is
                    // requested, the fallback orders by OccurredAtUtc descending, so the newest
                    // entries come first.
                    var data = AuditLogQueryComposer
                        .ApplySorts(query, request.Sorts, _sortMap, q => q.OrderByDescending(x => x.OccurredAtUtc))
                        .ThenByDescending(x => x.Id)
                        .Skip(paging)
                        .Take(pageSize);

                    // The projection runs as part of the database query, so only the mapped
                    // columns are read. A null TargetUserId becomes 0, which means callers cannot
                    // tell a missing user ID apart from an actual ID of 0.
                    var rows = data.Select(x => new UserLoginAuditLogRow
                    {
                        EntryCreatedAt = x.CreatedAtUtc,
                        EventOccurredAt = x.OccurredAtUtc,
                        AuthenticationType = x.AuthenticationType,
                        TargetUserName = x.TargetUserName,
                        TargetUserId = x.TargetUserId ?? 0,
                        Successful = x.IsSuccessful,
                        FailureReason = x.FailureReason,
                        MachineName = x.MachineName,
                        Source = x.Source,
                        Application = x.Application,
                        ApplicationPath = x.ApplicationPath,
                        ViewName = x.ViewName
                    }).ToList();

                    // Rows holds at most pageSize entries, while TotalCount lets the caller work
                    // out how many pages there are.
                    return new AuditLogQueryResponse<UserLoginAuditLogRow>
                    {
                        Rows = rows,
                        TotalCount = totalCount
                    };
                }
            });
        }

        /// <summary>
        /// Supported filter columns for authentication audit rows.
        /// </summary>
        private static readonly IDictionary<string, AuditLogFilterApplier<AuthenticationAuditLog>> _filterMap =
            new Dictionary<string, AuditLogFilterApplier<AuthenticationAuditLog>>(StringComparer.OrdinalIgnoreCase)
            {
                [nameof(AuthenticationAuditLog.OccurredAtUtc)] = (q, f) => q.ApplyDateTimeFilter(x => x.OccurredAtUtc, f),
                [nameof(AuthenticationAuditLog.TargetUserName)] = (q, f) => q.ApplyStringFilter(x => x.TargetUserName, f),
                [nameof(AuthenticationAuditLog.TargetUserId)] = (q, f) => q.ApplyNullableIntFilter(x => x.TargetUserId, f),
                [nameof(AuthenticationAuditLog.AuthenticationType)] = (q, f) => q.ApplyStringFilter(x => x.AuthenticationType, f),
                [nameof(AuthenticationAuditLog.Application)] = (q, f) => q.ApplyStringFilter(x => x.Application, f),
                [nameof(AuthenticationAuditLog.ApplicationPath)] = (q, f) => q.ApplyStringFilter(x => x.ApplicationPath, f),
                [nameof(AuthenticationAuditLog.ViewName)] = (q, f) => q.ApplyStringFilter(x => x.ViewName, f),
                [nameof(AuthenticationAuditLog.IsSuccessful)] = (q, f) => q.ApplyBooleanFilter(x => x.IsSuccessful, f),
                [nameof(AuthenticationAuditLog.FailureReason)] = (q, f) => q.ApplyStringFilter(x => x.FailureReason, f),
                [nameof(AuthenticationAuditLog.MachineName)] = (q, f) => q.ApplyStringFilter(x => x.MachineName, f),
                [nameof(AuthenticationAuditLog.Source)] = (q, f) => q.ApplyStringFilter(x => x.Source, f),
                [nameof(AuthenticationAuditLog.CreatedAtUtc)] = (q, f) => q.ApplyDateTimeFilter(x => x.CreatedAtUtc, f),
            };

        /// <summary>
        /// Supported sort columns for authentication audit rows.
        /// </summary>
        private static readonly IDictionary<string, AuditLogSortApplier<AuthenticationAuditLog>> _sortMap =
            new Dictionary<string, AuditLogSortApplier<AuthenticationAuditLog>>(StringComparer.OrdinalIgnoreCase)
            {
                [nameof(AuthenticationAuditLog.OccurredAtUtc)] = (src, ord, desc) => src.ApplySort(ord, x => x.OccurredAtUtc, desc),
                [nameof(AuthenticationAuditLog.TargetUserName)] = (src, ord, desc) => src.ApplySort(ord, x => x.TargetUserName, desc),
                [nameof(AuthenticationAuditLog.TargetUserId)] = (src, ord, desc) => src.ApplySort(ord, x => x.TargetUserId, desc),
                [nameof(AuthenticationAuditLog.AuthenticationType)] = (src, ord, desc) => src.ApplySort(ord, x => x.AuthenticationType, desc),
                [nameof(AuthenticationAuditLog.Application)] = (src, ord, desc) => src.ApplySort(ord, x => x.Application, desc),
                [nameof(AuthenticationAuditLog.ApplicationPath)] = (src, ord, desc) => src.ApplySort(ord, x => x.ApplicationPath, desc),
                [nameof(AuthenticationAuditLog.ViewName)] = (src, ord, desc) => src.ApplySort(ord, x => x.ViewName, desc),
                [nameof(AuthenticationAuditLog.IsSuccessful)] = (src, ord, desc) => src.ApplySort(ord, x => x.IsSuccessful, desc),
                [nameof(AuthenticationAuditLog.FailureReason)] = (src, ord, desc) => src.ApplySort(ord, x => x.FailureReason, desc),
                [nameof(AuthenticationAuditLog.MachineName)] = (src, ord, desc) => src.ApplySort(ord, x => x.MachineName, desc),
                [nameof(AuthenticationAuditLog.Source)] = (src, ord, desc) => src.ApplySort(ord, x => x.Source, desc),
                [nameof(AuthenticationAuditLog.CreatedAtUtc)] = (src, ord, desc) => src.ApplySort(ord, x => x.CreatedAtUtc, desc),
            };
    }

    /// <summary>
    /// Represents a normalized authentication audit log row for consumption outside Entity Framework.
    /// </summary>
    public sealed class UserLoginAuditLogRow
    {
        /// <summary>
        /// Gets or sets the UTC timestamp when the audit row was persisted.
        /// </summary>
        public DateTime EntryCreatedAt { get; set; }

        /// <summary>
        /// Gets or sets the UTC timestamp when the authentication event occurred.
        /// </summary>
        public DateTime EventOccurredAt { get; set; }

        /// <summary>
        /// Gets or sets the authentication type attempted, such as Password or PIN.
        /// </summary>
        public string AuthenticationType { get; set; } = string.Empty;

        /// <summary>
        /// Gets or sets the username targeted by the authentication attempt.
        /// </summary>
        public string TargetUserName { get; set; } = string.Empty;

        /// <summary>
        /// Gets or sets the user ID targeted by the authentication attempt.
        /// </summary>
        public int TargetUserId { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the authentication attempt succeeded.
        /// </summary>
        public bool Successful { get; set; }

        /// <summary>
        /// Gets or sets the reason recorded when the authentication attempt failed.
        /// </summary>
        public string FailureReason { get; set; }

        /// <summary>
        /// Gets or sets the machine name associated with the authentication attempt.
        /// </summary>
        public string MachineName { get; set; } = string.Empty;

        /// <summary>
        /// Gets or sets the logical source or component that generated the audit row.
        /// </summary>
        public string Source { get; set; } = string.Empty;

        /// <summary>
        /// Gets or sets the application name associated with the authentication event.
        /// </summary>
        public string Application { get; set; }

        /// <summary>
        /// Gets or sets the application path associated with the authentication event.
        /// </summary>
        public string ApplicationPath { get; set; }

        /// <summary>
        /// Gets or sets the view name associated with the authentication event.
        /// </summary>
        public string ViewName { get; set; }
    }
}
