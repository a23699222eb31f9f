/*
 * Mutable data carrier for one current alarm trigger on a variable, holding its rule, creation,
 * optional logsheet record key, acknowledgement state and the last value as text.
 */
using System;

namespace PELTENOR.Core.Features.Alarms.Queries;

public sealed class GetCurrentAlarmsResponse
{
    public Guid AlarmTriggerId { get; set; }

    public int VariableNo { get; set; }

    /// <summary>
    /// RuleName and CreatedBy start null until assigned, even though their types are non-nullable.
    /// </summary>
    public string RuleName { get; set; } = null!;

    public DateTime CreatedAtUtc { get; set; }

    public string CreatedBy { get; set; } = null!;

    public DateTime? LogsheetRecordKey { get; set; }

    public bool RequireAcknowledgement { get; set; }

    public string? AcknowledgedBy { get; set; }

    public DateTime? AcknowledgedAtUtc { get; set; }

    public string? LastValue { get; set; }
}
