/*
 * Adapts a GetVariableAlarmHistoryResponse into a COM-exposed history entry. The response
 * constructor copies each field through LoadFromGetVariableAlarmHistoryResponse, converting ids
 * and times to strings. The parameterless constructor leaves every string empty, VariableNo at 0
 * and RequireAcknowledgement at false.
 */
using PELTENOR.Core.Features.Alarms.Queries;
using PELTENOR.LegacyCOM.Interop.QWAccess60;
using System.Runtime.InteropServices;

namespace PELTENOR.Interop.Alarms;

[ComVisible(true)]
[Guid("F1A9C3D2-3B6E-4F8C-9F2A-8B5D6E7F9A0C")]
[ClassInterface(ClassInterfaceType.None)]
public class QWVariableAlarmHistory : IQWVariableAlarmHistory
{
    /// <summary>
    /// The empty-string initializers mean a default-constructed instance returns empty BSTRs rather
    /// than null.
    /// </summary>
    public string AlarmTriggerId { get; set; } = string.Empty;
    public string RuleName { get; set; } = string.Empty;
    public string CreatedAt { get; set; } = string.Empty;
    public string CreatedBy { get; set; } = string.Empty;
    public string ActionType { get; set; } = string.Empty;
    public string ActionValue { get; set; } = string.Empty;
    public string LogsheetRecordKey { get; set; } = string.Empty;
    public string LastValue { get; set; } = string.Empty;
    public string AppSchemaVersion { get; set; } = string.Empty;
    public string AcknowledgedBy { get; set; } = string.Empty;

    public QWVariableAlarmHistory()
    {
    }

    public QWVariableAlarmHistory(GetVariableAlarmHistoryResponse alarmHistory)
    {
        LoadFromGetVariableAlarmHistoryResponse(alarmHistory);
    }

    public int VariableNo { get; set; }
    public bool RequireAcknowledgement { get; set; }

    private void LoadFromGetVariableAlarmHistoryResponse(GetVariableAlarmHistoryResponse alarmHistory)
    {
        VariableNo = alarmHistory.VariableNo;
        AlarmTriggerId = alarmHistory.AlarmTriggerId.ToString();
        RuleName = alarmHistory.RuleName;
        // The UTC creation time is first shifted to the local time zone of the machine running
        // this code, then formatted. The string therefore depends on where it is read.
        CreatedAt = alarmHistory.CreatedAtUtc.ToLocalTime().ToNormalizedDateTimeString();
        CreatedBy = alarmHistory.CreatedBy;
        ActionType = alarmHistory.ActionType;
        ActionValue = alarmHistory.ActionValue;
        RequireAcknowledgement = alarmHistory.RequireAcknowledgement;
        // A null record key becomes an empty string. Otherwise it is formatted with the same
        // helper as CreatedAt.
        LogsheetRecordKey = alarmHistory.LogsheetRecordKey?.ToNormalizedDateTimeString() ?? string.Empty;
        // A null LastValue or AcknowledgedBy also becomes an empty string, so COM callers never
        // receive a null for these.
        LastValue = alarmHistory.LastValue ?? string.Empty;
        AppSchemaVersion = alarmHistory.AppSchemaVersion;
        AcknowledgedBy = alarmHistory.AcknowledgedBy ?? string.Empty;
    }
}
