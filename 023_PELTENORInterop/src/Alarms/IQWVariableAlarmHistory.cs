/*
 * Declares the COM-visible, read-only shape of one alarm history entry, returned by the history
 * methods of IQWAlarmClient. QWVariableAlarmHistory implements it and fills it from a query
 * response. DispIds 1 to 12 are the late-bound identifiers, and their order differs from
 * IQWAlarm's: here VariableNo is 1 and AlarmTriggerId is 2.
 */
using System.Runtime.InteropServices;

namespace PELTENOR.Interop.Alarms;

/// <summary>
/// Represents a variable alarm history entry.
/// </summary>
[ComVisible(true)]
[Guid("D4F3C1E2-3C6E-4F8C-9F2A-8B5D6E7F9A0B")]
public interface IQWVariableAlarmHistory
{
    [DispId(1)]
    [ComVisible(true)]
    int VariableNo { get; }

    [DispId(2)]
    [ComVisible(true)]
    string AlarmTriggerId { get; }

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
    string ActionType { get; }

    [DispId(7)]
    [ComVisible(true)]
    string ActionValue { get; }

    [DispId(8)]
    [ComVisible(true)]
    bool RequireAcknowledgement { get; }

    [DispId(9)]
    [ComVisible(true)]
    string LogsheetRecordKey { get; }

    [DispId(10)]
    [ComVisible(true)]
    string LastValue { get; }

    [DispId(11)]
    [ComVisible(true)]
    string AppSchemaVersion { get; }

    [DispId(12)]
    [ComVisible(true)]
    string AcknowledgedBy { get; }
}
