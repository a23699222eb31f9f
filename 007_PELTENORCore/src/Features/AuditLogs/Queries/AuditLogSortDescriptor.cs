/*
 * Names a field to sort on and a direction; only Descending reverses the order.
 */
namespace PELTENOR.Core.Features.AuditLogs.Queries;

public sealed class AuditLogSortDescriptor
{
    public string Field { get; set; } = null!;
    public AuditLogSortDirection Direction { get; set; }
}
