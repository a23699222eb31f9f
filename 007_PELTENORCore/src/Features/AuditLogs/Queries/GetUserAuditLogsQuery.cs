/*
 * Returns user-change audit entries from the audit-log database, filtered, sorted and paged. A
 * request's filter and sort entries are looked up by column name in two static maps, and each
 * entry applies its own predicate or ordering to the query over UserAuditLogs. Get counts the
 * filtered entries, orders and pages them, and turns each entry into a flat row object, returning
 * the rows and the count together. Each call opens and disposes its own context, and the whole run
 * is timed through the class's logger.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.EntityFrameworkCore;
using PELTENOR.Core.Configuration.Options;
using PELTENOR.Core.Data;
using PELTENOR.Data.AuditLogModels;
using PELTENOR.Logging;

namespace PELTENOR.Core.Features.AuditLogs.Queries;

/// <summary>
/// One flattened audit entry as returned to callers; it is filled only by the projection in Get,
/// which renames the stored creation and occurrence times.
/// </summary>
public sealed class UserChangeAuditLogRow
{
    public DateTime  EntryCreatedAt  { get; set; }
    public DateTime  EventOccurredAt { get; set; }
    public Guid      ChangeId        { get; set; }
    public string    ChangeType      { get; set; } = string.Empty;

    public string  TargetUserName { get; set; } = string.Empty;
    /// <summary>
    /// Zero when the stored target user id is null, since the projection maps null to 0; a real id
    /// of 0 looks the same as a missing one.
    /// </summary>
    public int     TargetUserId   { get; set; }
    public string  FieldName      { get; set; } = string.Empty;
    public string? OldValue       { get; set; }
    public string? NewValue       { get; set; }

    public string ActorUserName { get; set; } = string.Empty;
    public string MachineName   { get; set; } = string.Empty;
    public string Source        { get; set; } = string.Empty;
}

public sealed class GetUserAuditLogsQuery
{
    private readonly QWLogger _timingLogger = new QWLogger(typeof(GetUserAuditLogsQuery), true);

    /// <summary>
    /// Maps a filter's column name to the typed filter for that column; the comparer ignores case,
    /// so "changetype" and "ChangeType" find the same entry. ApplyFilters decides what happens to
    /// names not found here.
    /// </summary>
    private static readonly IDictionary<string, AuditLogFilterApplier<UserAuditLog>> _filterMap =
        new Dictionary<string, AuditLogFilterApplier<UserAuditLog>>(StringComparer.OrdinalIgnoreCase)
        {
            ["OccurredAtUtc"] = (q, f) => q.ApplyDateTimeFilter(x => x.OccurredAtUtc,  f),
            ["ChangeType"] = (q, f) => q.ApplyStringFilter(x => x.ChangeType, f),
            ["TargetUserName"] = (q, f) => q.ApplyStringFilter(x => x.TargetUserName, f),
            ["TargetUserId"] = (q, f) => q.ApplyNullableIntFilter(x => x.TargetUserId, f),
            ["FieldName"] = (q, f) => q.ApplyStringFilter(x => x.FieldName, f),
            ["OldValue"] = (q, f) => q.ApplyStringFilter(x => x.OldValue, f),
            ["NewValue"] = (q, f) => q.ApplyStringFilter(x => x.NewValue, f),
            ["ChangeId"] = (q, f) => q.ApplyGuidFilter(x => x.ChangeId, f),
            ["ActorUserName"] = (q, f) => q.ApplyStringFilter(x => x.ActorUserName, f),
            ["MachineName"] = (q, f) => q.ApplyStringFilter(x => x.MachineName, f),
            ["Source"] = (q, f) => q.ApplyStringFilter(x => x.Source, f),
            ["CreatedAtUtc"] = (q, f) => q.ApplyDateTimeFilter(x => x.CreatedAtUtc, f),
        };


    /// <summary>
    /// Uses the same column names as the filter map, and each entry orders by that column in the
    /// requested direction. The two maps are separate, so a column could be filterable without
    /// being sortable, or the reverse.
    /// </summary>
    private static readonly IDictionary<string, AuditLogSortApplier<UserAuditLog>> _sortMap =
        new Dictionary<string, AuditLogSortApplier<UserAuditLog>>(StringComparer.OrdinalIgnoreCase)
        {
            ["OccurredAtUtc"]  = (src, ord, desc) => src.ApplySort(ord, x => x.OccurredAtUtc,  desc),
            ["ChangeType"] = (src, ord, desc) => src.ApplySort(ord, x => x.ChangeType, desc),
            ["TargetUserName"] = (src, ord, desc) => src.ApplySort(ord, x => x.TargetUserName, desc),
            ["TargetUserId"] = (src, ord, desc) => src.ApplySort(ord, x => x.TargetUserId, desc),
            ["FieldName"] = (src, ord, desc) => src.ApplySort(ord, x => x.FieldName, desc),
            ["OldValue"] = (src, ord, desc) => src.ApplySort(ord, x => x.OldValue, desc),
            ["NewValue"] = (src, ord, desc) => src.ApplySort(ord, x => x.NewValue, desc),
            ["ChangeId"] = (src, ord, desc) => src.ApplySort(ord, x => x.ChangeId, desc),
            ["ActorUserName"] = (src, ord, desc) => src.ApplySort(ord, x => x.ActorUserName, desc),
            ["MachineName"] = (src, ord, desc) => src.ApplySort(ord, x => x.MachineName, desc),
            ["Source"] = (src, ord, desc) => src.ApplySort(ord, x => x.Source, desc),
            ["CreatedAtUtc"]   = (src, ord, desc) => src.ApplySort(ord, x => x.CreatedAtUtc,   desc),
        };

    public AuditLogQueryResponse<UserChangeAuditLogRow> Get(AuditLogQueryRequest request)
        => new ExecutionTimer(_timingLogger, nameof(Get)).Using(logger =>
        {
            request.GetPaging(out var page, out var pageSize);

            var sharedOptions = SharedConfigOptions.Create();
            // The context lives until the lambda returns. ToList below runs the query inside this
            // scope, so the rows are read before the context is disposed rather than returned as a
            // deferred query.
            using var db      = QWDbContextFactory.CreateAuditLog(sharedOptions.Connections);

            // Tracking is turned off because the rows are only read and projected, never saved.
            var query = db.UserAuditLogs.AsNoTracking()
                .ApplyFilters(request.Filters, _filterMap);

            // The count is taken after filtering but before sorting and paging, so TotalCount is
            // every matching entry, for example 230 even when a page holds 50.
            var totalCount = query.Count();

            // With no sort requested, the newest OccurredAtUtc comes first. The descending Id
            // after any chosen sort breaks ties, so entries with equal keys keep a fixed order and
            // do not shift between pages.
            var rows = query
                .ApplySorts(
                    request.Sorts,
                    _sortMap,
                    defaultSort: q => q.OrderByDescending(x => x.OccurredAtUtc))
                .ThenByDescending(x => x.Id)
                .Skip(page)
                .Take(pageSize)
                .Select(x => new UserChangeAuditLogRow
                {
                    EntryCreatedAt  = x.CreatedAtUtc,
                    EventOccurredAt = x.OccurredAtUtc,
                    ChangeId        = x.ChangeId,
                    ChangeType      = x.ChangeType,
                    TargetUserName  = x.TargetUserName,
                    TargetUserId    = x.TargetUserId ?? 0,
                    FieldName       = x.FieldName,
                    OldValue        = x.OldValue,
                    NewValue        = x.NewValue,
                    ActorUserName   = x.ActorUserName,
                    MachineName     = x.MachineName,
                    Source          = x.Source,
                })
                .ToList();

            // Rows and total come back together; when nothing matches, the list is empty and the
            // count is 0.
            return new AuditLogQueryResponse<UserChangeAuditLogRow> { Rows = rows, TotalCount = totalCount };
        });
}
