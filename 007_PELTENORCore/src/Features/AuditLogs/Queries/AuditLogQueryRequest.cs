/*
 * Holds one audit-log query: 1-based paging that defaults to page 1 of 20 rows, and sort and
 * filter lists that default to empty, meaning default ordering and no filtering.
 */
using System;
using System.Collections.Generic;

namespace PELTENOR.Core.Features.AuditLogs.Queries;

public sealed class AuditLogQueryRequest
{
    public string? ApplicationFilePath {  get; set; }

    public int PageNumber { get; set; } = 1;
    public int PageSize { get; set; } = 20;
    public IReadOnlyList<AuditLogSortDescriptor> Sorts { get; set; } = Array.Empty<AuditLogSortDescriptor>();
    public IReadOnlyList<AuditLogFilterDescriptor> Filters { get; set; } = Array.Empty<AuditLogFilterDescriptor>();
}
