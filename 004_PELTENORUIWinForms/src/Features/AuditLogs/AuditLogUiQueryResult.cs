/*
 * Wraps one page of typed display rows with its paging numbers, exposing the rows through
 * IAuditLogUiQueryResult as an untyped object, plus RowType, for code that does not know TRow.
 */
using System;
using System.Collections.Generic;

namespace PELTENOR.UI.WinForms.Features.AuditLogs
{
    internal sealed class AuditLogUiQueryResult<TRow> : IAuditLogUiQueryResult
    {
        public IReadOnlyList<TRow> Rows { get; set; } = [];

        object IAuditLogUiQueryResult.Rows => Rows;

        /// <summary>
        /// Counts only the rows in this page; TotalCount holds the query's full count.
        /// </summary>
        public int RowCount => Rows.Count;

        public int TotalCount { get; set; }

        public int PageNumber { get; set; }

        public int PageSize { get; set; }

        public Type RowType => typeof(TRow);
    }
}
