/*
 * Sort direction for audit log queries; the delegate adds an ordering from the source, any
 * existing ordering and a descending flag.
 */
using System.Linq;
using System.Linq.Expressions;

namespace PELTENOR.Core.Features.AuditLogs.Queries
{
    internal delegate IOrderedQueryable<TModel> AuditLogSortApplier<TModel>(IQueryable<TModel> source, IOrderedQueryable<TModel> ordered, bool descending);

    public enum AuditLogSortDirection
    {
        Ascending,
        Descending
    }
}
