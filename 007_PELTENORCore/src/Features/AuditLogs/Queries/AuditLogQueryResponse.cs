/*
 * Returns one page of Rows with a TotalCount; Rows defaults to an empty list, not null.
 */
using System;
using System.Collections.Generic;

namespace PELTENOR.Core.Features.AuditLogs.Queries;

public sealed class AuditLogQueryResponse<TRow>
{
    public int TotalCount { get; set; }
    public IReadOnlyList<TRow> Rows { get; set; } = Array.Empty<TRow>();
}
