/*
 * Whether audit log filter predicates are joined with AND or OR.
 */
namespace PELTENOR.Core.Features.AuditLogs.Queries
{
    public enum AuditLogPredicateType
    {
        And,
        Or
    }
}
