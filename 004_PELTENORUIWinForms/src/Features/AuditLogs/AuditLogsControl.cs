/*
 * Declares the audit-log filter, view and export-format enums, plus a paged query-result contract
 * that exposes untyped rows with their row type and paging counts.
 */
using System;

namespace PELTENOR.UI.WinForms.Features.AuditLogs;

public enum AuditLogTypeFilter { All, Users, Applications, Security, Application }

public enum AuditLogView
{
    UsersChanges,
    UsersLogins,
    ReportDocumentsChanges,
    ReportDocumentsRuns
}

enum ExportFormat { Csv, Excel }

interface IAuditLogUiQueryResult
{
    object Rows { get; }
    int RowCount { get; }
    Type RowType { get; }
    int TotalCount { get; }
    int PageNumber { get; }
    int PageSize { get; }
}
