using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using Microsoft.EntityFrameworkCore;
using PELTENOR.Core.Data;
using PELTENOR.Core.Configuration.Options;
using PELTENOR.Data;
using PELTENOR.Data.AuditLogModels;
using PELTENOR.Logging;

namespace PELTENOR.Core.Features.AuditLogs.Queries;

/// <summary>
/// Data-access query that retrieves document change audit log rows from the audit database,
/// projected to <see cref="ReportChangeAuditLogRow"/> for use by report generators.
/// </summary>
public sealed class GetDocumentAuditLogsQuery
{
    private readonly QWLogger _timingLogger = new QWLogger(typeof(GetDocumentAuditLogsQuery), true);

    /// <summary>
    /// Filter field names are matched ignoring case, so "changetype" and "ChangeType" reach the
    /// same column. Each key maps a field name to the column it filters and a string, Guid or date
    /// filter on that column.
    /// </summary>
    private static readonly IDictionary<string, AuditLogFilterApplier<DocumentAuditLog>> _filterMap
        = new Dictionary<string, AuditLogFilterApplier<DocumentAuditLog>>(StringComparer.OrdinalIgnoreCase)
        {
            ["OccurredAtUtc"] = (q, f) => AuditLogQueryComposer.ApplyDateTimeFilter(q, x => x.OccurredAtUtc, f),
            ["SourceDocumentName"] = (q, f) => AuditLogQueryComposer.ApplyStringFilter(q, x => x.SourceDocumentName, f),
            ["Application"] = (q, f) => AuditLogQueryComposer.ApplyStringFilter(q, x => x.Application, f),
            ["ApplicationPath"] = (q, f) => AuditLogQueryComposer.ApplyStringFilter(q, x => x.ApplicationPath, f),
            ["ChangeType"] = (q, f) => AuditLogQueryComposer.ApplyStringFilter(q, x => x.ChangeType, f),
            ["DocumentEntity"] = (q, f) => AuditLogQueryComposer.ApplyStringFilter(q, x => x.DocumentEntity, f),
            ["DocumentId"] = (q, f) => AuditLogQueryComposer.ApplyGuidFilter(q, x => x.DocumentId, f),
            ["MachineName"] = (q, f) => AuditLogQueryComposer.ApplyStringFilter(q, x => x.MachineName, f),
            ["Source"] = (q, f) => AuditLogQueryComposer.ApplyStringFilter(q, x => x.Source, f),
            ["CreatedAtUtc"] = (q, f) => AuditLogQueryComposer.ApplyDateTimeFilter(q, x => x.CreatedAtUtc, f),
        };

    /// <summary>
    /// The sort keys mirror the filter keys and are matched ignoring case in the same way.
    /// ActorUserName and ChangeId are projected into rows but have no entry in either map, so they
    /// cannot be filtered or sorted on.
    /// </summary>
    private static readonly IDictionary<string, AuditLogSortApplier<DocumentAuditLog>> _sortMap
        = new Dictionary<string, AuditLogSortApplier<DocumentAuditLog>>(StringComparer.OrdinalIgnoreCase)
        {
            ["OccurredAtUtc"] = (src, ord, desc) => AuditLogQueryComposer.ApplySort(src, ord, x => x.OccurredAtUtc, desc),
            ["SourceDocumentName"] = (src, ord, desc) => AuditLogQueryComposer.ApplySort(src, ord, x => x.SourceDocumentName, desc),
            ["Application"] = (src, ord, desc) => AuditLogQueryComposer.ApplySort(src, ord, x => x.Application, desc),
            ["ApplicationPath"] = (src, ord, desc) => AuditLogQueryComposer.ApplySort(src, ord, x => x.ApplicationPath, desc),
            ["ChangeType"] = (src, ord, desc) => AuditLogQueryComposer.ApplySort(src, ord, x => x.ChangeType, desc),
            ["DocumentEntity"] = (src, ord, desc) => AuditLogQueryComposer.ApplySort(src, ord, x => x.DocumentEntity, desc),
            ["DocumentId"] = (src, ord, desc) => AuditLogQueryComposer.ApplySort(src, ord, x => x.DocumentId, desc),
            ["MachineName"] = (src, ord, desc) => AuditLogQueryComposer.ApplySort(src, ord, x => x.MachineName, desc),
            ["Source"] = (src, ord, desc) => AuditLogQueryComposer.ApplySort(src, ord, x => x.Source, desc),
            ["CreatedAtUtc"] = (src, ord, desc) => AuditLogQueryComposer.ApplySort(src, ord, x => x.CreatedAtUtc, desc),
        };

    /// <summary>
    /// Executes the query against the audit database and returns a paged, filtered, sorted collection of <see cref="ReportChangeAuditLogRow"/>.
    /// </summary>
    public AuditLogQueryResponse<ReportChangeAuditLogRow> Get(AuditLogQueryRequest request)
    {
        // The whole body, database work included, runs inside the timer, so the time logged under
        // "Get" covers opening the connection, the count and the page query.
        return new ExecutionTimer(_timingLogger, "Get").Using(logger =>
        {
            // The page number is used as a zero-based index in the Skip below: page 2 with a page
            // size of 50 skips 100 rows and returns rows 101 to 150.
            AuditLogQueryComposer.GetPaging(request, out int page, out int pageSize);

            // The context is disposed when the timed delegate returns, so every query built on it
            // must be run inside this block, as Count and ToList are here.
            using var auditDb = QWDbContextFactory.CreateAuditLog(
                SharedConfigOptions.Create().Connections,
                request.ApplicationFilePath,
                true,
                true);

            // AsNoTracking fits this read-only use, since the rows are never saved back and the
            // context is disposed once this method returns.
            IQueryable<DocumentAuditLog> baseQuery = AuditLogQueryComposer.ApplyFilters(
                auditDb.DocumentAuditLogs.AsNoTracking(),
                request.Filters,
                _filterMap);

            // The count is taken after filtering but before sorting and paging, so TotalCount
            // covers every match and not just the rows on this page. It costs its own round trip
            // to the database.
            int totalCount = baseQuery.Count();

            IQueryable<DocumentAuditLog> pageQuery = AuditLogQueryComposer
                .ApplySorts(
                    baseQuery,
                    request.Sorts,
                    _sortMap,
                    q => q.OrderByDescending(x => x.OccurredAtUtc))
                .ThenByDescending(x => x.Id)
                .Skip(page * pageSize)
                .Take(pageSize);

            // The projection is part of the query, so only these columns are read from the
            // database and ToList runs it once for the current page.
            var projected = pageQuery.Select(x => new ReportChangeAuditLogRow
            {
                EntryCreatedAt = x.CreatedAtUtc,
                EventOccurredAt = x.OccurredAtUtc,
                Application = x.Application,
                ApplicationPath = x.ApplicationPath,
                DocumentId = x.DocumentId,
                ChangeId = x.ChangeId,
                ChangeType = x.ChangeType,
                SourceDocumentName = x.SourceDocumentName,
                DocumentEntity = x.DocumentEntity,
                ActorUserName = x.ActorUserName,
                MachineName = x.MachineName,
                Source = x.Source,
            }).ToList();

            return new AuditLogQueryResponse<ReportChangeAuditLogRow>
            {
                Rows = projected,
                TotalCount = totalCount,
            };
        });
    }
}

/// <summary>
/// Represents a single document change audit log entry as projected for the report layer.
/// </summary>
public sealed class ReportChangeAuditLogRow
{
    /// <summary>Gets or sets when the audit record was created.</summary>
    public DateTime EntryCreatedAt { get; set; }

    /// <summary>Gets or sets when the audited application event occurred.</summary>
    public DateTime EventOccurredAt { get; set; }

    /// <summary>Gets or sets the name of the application that triggered the change.</summary>
    public string Application { get; set; } = string.Empty;

    /// <summary>Gets or sets the file path of the application that triggered the change.</summary>
    public string? ApplicationPath { get; set; }

    /// <summary>Gets or sets the identifier of the document that was changed.</summary>
    public Guid DocumentId { get; set; }

    /// <summary>Gets or sets the unique identifier of this change entry.</summary>
    public Guid ChangeId { get; set; }

    /// <summary>Gets or sets the type of change that occurred.</summary>
    public string ChangeType { get; set; } = string.Empty;

    /// <summary>Gets or sets the name of the document at the time of the change.</summary>
    public string SourceDocumentName { get; set; } = string.Empty;

    /// <summary>Gets or sets the name of the entity type the document represents.</summary>
    public string DocumentEntity { get; set; } = string.Empty;

    /// <summary>Gets or sets the name of the user who performed the change.</summary>
    public string ActorUserName { get; set; } = string.Empty;

    /// <summary>Gets or sets the name of the machine where the change occurred.</summary>
    public string? MachineName { get; set; }

    /// <summary>Gets or sets the source component that triggered this audit entry.</summary>
    public string Source { get; set; } = string.Empty;
}
