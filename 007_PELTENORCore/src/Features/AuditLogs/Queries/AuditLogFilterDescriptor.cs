/*
 * Describes one filter: a field name, an operator, how it joins earlier filters, and optional
 * value text.
 */
namespace PELTENOR.Core.Features.AuditLogs.Queries;

public sealed class AuditLogFilterDescriptor
{
    public string Field { get; set; } = null!;
    public AuditLogFilterOperator Operator { get; set; }
    public AuditLogPredicateType Predicate { get; set; }
    public string? Value { get; set; }
}
