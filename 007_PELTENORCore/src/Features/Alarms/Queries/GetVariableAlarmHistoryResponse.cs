/*
 * Mutable record of one alarm history entry for a variable: the trigger, its rule and creator, the
 * action type and value, acknowledgement details and the last value as text.
 */
using System;

namespace PELTENOR.Core.Features.Alarms.Queries;

public sealed class GetVariableAlarmHistoryResponse
{
    public int VariableNo { get; set; }

    public Guid AlarmTriggerId { get; set; }

    /// <summary>
    /// RuleName, CreatedBy and ActionType start null until assigned; the null-forgiving
    /// initializers only quiet nullable-analysis warnings.
    /// </summary>
    public string RuleName { get; set; } = null!;

    public DateTime CreatedAtUtc { get; set; }

    public string CreatedBy { get; set; } = null!;

    public string ActionType { get; set; } = null!;

    public string? ActionValue { get; set; }

    public bool RequireAcknowledgement { get; set; }

    public DateTime? LogsheetRecordKey { get; set; }

    public string? LastValue { get; set; }

    public string? AppSchemaVersion { get; set; }

    public string? AcknowledgedBy { get; set; }
}
