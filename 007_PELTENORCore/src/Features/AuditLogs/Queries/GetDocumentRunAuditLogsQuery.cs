using Microsoft.EntityFrameworkCore;
using PELTENOR.Core.Configuration.Options;
using PELTENOR.Core.Data;
using PELTENOR.Data;
using PELTENOR.Data.AuditLogModels;
using PELTENOR.Logging;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;

namespace PELTENOR.Core.Features.AuditLogs.Queries
{
  /// <summary>
  /// Query for fetching audit log records for GenerateDocument runs, supporting filtering, sorting, and pagination.
  /// </summary>
  public sealed class GetDocumentRunAuditLogsQuery
  {
    /// <summary>
    /// Each instance has its own logger with timing enabled. Get runs inside an ExecutionTimer that
    /// uses this logger.
    /// </summary>
    private readonly QWLogger _timingLogger = new QWLogger(typeof(GetDocumentRunAuditLogsQuery), enableTimingLogging: true);

    /// <summary>
    /// Maps filterable field names (case-insensitive) to the filter that applies to that field.
    /// </summary>
    private static readonly IDictionary<string, AuditLogFilterApplier<DocumentRunAuditLog>> _filterMap = new Dictionary<string, AuditLogFilterApplier<DocumentRunAuditLog>>(StringComparer.OrdinalIgnoreCase)
    {
      [nameof(DocumentRunAuditLog.OccurredAtUtc)] = (q, f) => q.ApplyDateTimeFilter(x => x.OccurredAtUtc, f),
      [nameof(DocumentRunAuditLog.RunId)] = (q, f) => q.ApplyNullableGuidFilter(x => x.RunId, f),
      [nameof(DocumentRunAuditLog.SourceDocumentName)] = (q, f) => q.ApplyStringFilter(x => x.SourceDocumentName, f),
      [nameof(DocumentRunAuditLog.Application)] = (q, f) => q.ApplyStringFilter(x => x.Application, f),
      [nameof(DocumentRunAuditLog.ApplicationPath)] = (q, f) => q.ApplyStringFilter(x => x.ApplicationPath, f),
      [nameof(DocumentRunAuditLog.ViewName)] = (q, f) => q.ApplyStringFilter(x => x.ViewName, f),
      [nameof(DocumentRunAuditLog.DocumentId)] = (q, f) => q.ApplyGuidFilter(x => x.DocumentId, f),
      [nameof(DocumentRunAuditLog.SourceTemplatePath)] = (q, f) => q.ApplyStringFilter(x => x.SourceTemplatePath, f),
      [nameof(DocumentRunAuditLog.OutputDocumentPath)] = (q, f) => q.ApplyStringFilter(x => x.OutputDocumentPath, f),
      [nameof(DocumentRunAuditLog.OutputDocumentFileHash)] = (q, f) => q.ApplyStringFilter(x => x.OutputDocumentFileHash, f),
      [nameof(DocumentRunAuditLog.MachineName)] = (q, f) => q.ApplyStringFilter(x => x.MachineName, f),
      [nameof(DocumentRunAuditLog.Source)] = (q, f) => q.ApplyStringFilter(x => x.Source, f),
      [nameof(DocumentRunAuditLog.CreatedAtUtc)] = (q, f) => q.ApplyDateTimeFilter(x => x.CreatedAtUtc, f)
    };

    /// <summary>
    /// Maps sortable field names (case-insensitive) to the sort that applies to that field.
    /// </summary>
    private static readonly IDictionary<string, AuditLogSortApplier<DocumentRunAuditLog>> _sortMap = new Dictionary<string, AuditLogSortApplier<DocumentRunAuditLog>>(StringComparer.OrdinalIgnoreCase)
    {
      [nameof(DocumentRunAuditLog.OccurredAtUtc)] = (src, ord, desc) => src.ApplySort(ord, x => x.OccurredAtUtc, desc),
      [nameof(DocumentRunAuditLog.RunId)] = (src, ord, desc) => src.ApplySort(ord, x => x.RunId, desc),
      [nameof(DocumentRunAuditLog.SourceDocumentName)] = (src, ord, desc) => src.ApplySort(ord, x => x.SourceDocumentName, desc),
      [nameof(DocumentRunAuditLog.Application)] = (src, ord, desc) => src.ApplySort(ord, x => x.Application, desc),
      [nameof(DocumentRunAuditLog.ApplicationPath)] = (src, ord, desc) => src.ApplySort(ord, x => x.ApplicationPath, desc),
      [nameof(DocumentRunAuditLog.ViewName)] = (src, ord, desc) => src.ApplySort(ord, x => x.ViewName, desc),
      [nameof(DocumentRunAuditLog.DocumentId)] = (src, ord, desc) => src.ApplySort(ord, x => x.DocumentId, desc),
      [nameof(DocumentRunAuditLog.SourceTemplatePath)] = (src, ord, desc) => src.ApplySort(ord, x => x.SourceTemplatePath, desc),
      [nameof(DocumentRunAuditLog.OutputDocumentPath)] = (src, ord, desc) => src.ApplySort(ord, x => x.OutputDocumentPath, desc),
      [nameof(DocumentRunAuditLog.OutputDocumentFileHash)] = (src, ord, desc) => src.ApplySort(ord, x => x.OutputDocumentFileHash, desc),
      [nameof(DocumentRunAuditLog.MachineName)] = (src, ord, desc) => src.ApplySort(ord, x => x.MachineName, desc),
      [nameof(DocumentRunAuditLog.Source)] = (src, ord, desc) => src.ApplySort(ord, x => x.Source, desc),
      [nameof(DocumentRunAuditLog.CreatedAtUtc)] = (src, ord, desc) => src.ApplySort(ord, x => x.CreatedAtUtc, desc)
    };

    /// <summary>
    /// Executes a query to retrieve a paginated list of document run audit log entries based on the specified filtering, sorting, and paging criteria.
    /// </summary>
    /// <remarks>Returns an empty list of rows and a total count of zero if no entries match the provided
    /// filters. The method does not track or modify the underlying data. The total count reflects all entries matching
    /// the filters, regardless of pagination.</remarks>
    /// <param name="request">The query parameters specifying the application file path, filters, sort options, and paging information for
    /// retrieving document run audit logs.</param>
    /// <returns>An AuditLogQueryResponse containing a page of report document run audit log rows and the total count of
    /// matching entries.</returns>
    public AuditLogQueryResponse<ReportDocumentRunAuditLogRow> Get(AuditLogQueryRequest request) =>
      new ExecutionTimer(_timingLogger, nameof(Get)).Using(logger =>
    {
      // skip and take come from the request's paging and feed Skip/Take below. The count ignores
      // them.
      request.GetPaging(out var skip, out var take);

      // The context lives only for this block. Everything must be read with Count and ToList
      // before the block ends, because a deferred query run after disposal would fail.
      using (var db = QWDbContextFactory.CreateAuditLog(SharedConfigOptions.Create().Connections, request.ApplicationFilePath))
      {
        // Filters go on before both the count and the page, so the two always agree. Field names
        // missing from _filterMap get no mapped filter. AsNoTracking keeps the context from
        // tracking the read-only rows.
        var q = db.DocumentRunAuditLogs.AsNoTracking()
                .ApplyFilters(request.Filters, _filterMap);

        // The count runs on the filtered query before sorting and paging, so TotalCount covers
        // every matching entry, not just this page. It is a separate round trip from the page
        // query.
        var totalCount = q.Count();

        // ThenByDescending on Id is always the last sort key, so rows with equal sort values come
        // back in a fixed order. Without it, Skip/Take could repeat or drop rows across pages.
        // When the request has no sorts, the default is newest OccurredAtUtc first.
        var pageQ = q
            .ApplySorts(request.Sorts, _sortMap, src => src.OrderByDescending(x => x.OccurredAtUtc))
            .ThenByDescending(x => x.Id)
            .Skip(skip)
            .Take(take);

        // The projection is translated into the SQL select, so only these columns are read. ToList
        // runs the query while the context is still open.
        var rowsPage = pageQ
            .Select(x => new ReportDocumentRunAuditLogRow
            {
              EntryCreatedAt = x.CreatedAtUtc,
              EventOccurredAt = x.OccurredAtUtc,
              Application = x.Application,
              ApplicationPath = x.ApplicationPath,
              DocumentId = x.DocumentId,
              SourceDocumentName = x.SourceDocumentName,
              SourceTemplatePath = x.SourceTemplatePath,
              OutputDocumentPath = x.OutputDocumentPath,
              OutputDocumentFileHash = x.OutputDocumentFileHash,
              ActorUserName = x.ActorUserName,
              MachineName = x.MachineName,
              ViewName = x.ViewName,
              RunId = x.RunId,
              Source = x.Source
            })
            .ToList();

        // If nothing matches, Rows is an empty list and TotalCount is zero.
        return new AuditLogQueryResponse<ReportDocumentRunAuditLogRow>
        {
          Rows = rowsPage,
          TotalCount = totalCount
        };
      }
    });

  }

  // ----------------------------------------
  // Projection contract for grid
  // ----------------------------------------
  public sealed class ReportDocumentRunAuditLogRow
  {
    public DateTime EntryCreatedAt { get; set; }            // audit write time
    public DateTime EventOccurredAt { get; set; }           // real event time

    /// <summary>
    /// The empty-string default only holds for rows built outside the query. The projection assigns
    /// the column value as read.
    /// </summary>
    public string Application { get; set; } = string.Empty;
    public string ApplicationPath { get; set; }

    /// <summary>
    /// DocumentId maps from a non-nullable Guid, so every row carries one.
    /// </summary>
    public Guid DocumentId { get; set; }

    public string SourceDocumentName { get; set; }
    public string SourceTemplatePath { get; set; }
    public string OutputDocumentPath { get; set; }

    public string OutputDocumentFileHash { get; set; }
    /// <summary>
    /// ActorUserName is returned to the grid but has no entry in _filterMap or _sortMap, so it
    /// cannot be filtered or sorted on.
    /// </summary>
    public string ActorUserName { get; set; }
    public string MachineName { get; set; }
    public string ViewName { get; set; }
    /// <summary>
    /// RunId is nullable here as in the entity, which is why its filter uses
    /// ApplyNullableGuidFilter while DocumentId uses ApplyGuidFilter.
    /// </summary>
    public Guid? RunId { get; set; }
    public string Source { get; set; } = string.Empty;
  }
}
