/*
 * Holds the paging, sort, filter and path settings for one audit log grid query, defaulting to
 * page 1 with 20 rows and empty sort and filter lists.
 */
using System.Collections.Generic;
using PELTENOR.Core.Features.AuditLogs.Queries;

namespace PELTENOR.UI.WinForms.Features.AuditLogs
{
    internal sealed class AuditLogUiQueryRequest
    {
        public AuditLogView View { get; set; }
        public int PageNumber { get; set; } = 1;
        public int PageSize { get; set; } = 20;
        public IReadOnlyList<AuditLogSortDescriptor> Sorts { get; set; } = [];

        public IReadOnlyList<AuditLogFilterDescriptor> Filters { get; set; } = [];

        public string ApplicationFilePath { get; set; }
    }
}
