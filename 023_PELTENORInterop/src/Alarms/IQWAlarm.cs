/*
 * Declares the COM-visible, read-only shape of one active alarm, which
 * IQWAlarmClient.GetActiveAlarms returns inside a SAFEARRAY of IDispatch. Late-bound callers reach
 * each property through its DispId, 1 to 10, so renumbering or reusing an id breaks existing
 * script callers. Times and values are exposed as strings, so callers parse them.
 */
using System.Runtime.InteropServices;

namespace PELTENOR.Interop.Alarms;

/// <summary>
/// Represents an active alarm.
/// </summary>
[ComVisible(true)]
[Guid("DBB6B9EE-5EE3-4BC2-81C6-9AE4DB864EE0")]
public interface IQWAlarm
{
    [DispId(1)]
    [ComVisible(true)]
    string AlarmTriggerId { get; }

    [DispId(2)]
    [ComVisible(true)]
    int VariableNo { get; }

    [DispId(3)]
    [ComVisible(true)]
    string RuleName { get; }

    [DispId(4)]
    [ComVisible(true)]
    string CreatedAt { get; }

    [DispId(5)]
    [ComVisible(true)]
    string CreatedBy { get; }

    [DispId(6)]
    [ComVisible(true)]
    string LogsheetRecordKey { get; }

    [DispId(7)]
    [ComVisible(true)]
    bool RequireAcknowledgement { get; }

    [DispId(8)]
    [ComVisible(true)]
    string AcknowledgedBy { get; }

    [DispId(9)]
    [ComVisible(true)]
    string AcknowledgedAt { get; }

    [DispId(10)]
    [ComVisible(true)]
    string LastValue { get; }
}
