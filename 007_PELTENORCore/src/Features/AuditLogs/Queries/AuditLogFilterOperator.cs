/*
 * Lists comparison operators for audit log filters, including null and empty checks and negated
 * text matches. The delegate type applies one filter descriptor to a query and returns the
 * narrowed query.
 */
using System.Linq;
using System.Linq.Expressions;

namespace PELTENOR.Core.Features.AuditLogs.Queries
{
    internal delegate IQueryable<TModel> AuditLogFilterApplier<TModel>(IQueryable<TModel> query, AuditLogFilterDescriptor filter);

    public enum AuditLogFilterOperator
    {
        Equals,
        NotEquals,
        Contains,
        StartsWith,
        EndsWith,
        GreaterThan,
        GreaterThanOrEqual,
        LessThan,
        LessThanOrEqual,
        NotContains,
        NotStartsWith,
        NotEndsWith,
        IsNull,
        IsNotNull,
        IsEmpty,
        IsNotEmpty
    }
}
