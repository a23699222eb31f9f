/*
 * Declares the COM contract for alarm work on one application file, mostly narrowed to a view
 * name: reading active alarms and counts, starting or running calculations, acknowledging and
 * commenting, and reading history. List results come back as SAFEARRAYs of IDispatch, so script
 * clients use the elements through IQWAlarm or IQWVariableAlarmHistory. Action methods return a
 * BSTR, while the Is and Has methods return plain booleans for polling or gating. Every member has
 * a fixed DispId from 1 to 19, and late-bound callers depend on those numbers.
 */
using System.Runtime.InteropServices;

namespace PELTENOR.Interop.Alarms;

[ComVisible(true)]
[Guid("867C92DD-5CF9-4B2B-8441-A1A4037B084F")]
public interface IQWAlarmClient
{
    /// <summary>
    /// Marshalling the array as a SAFEARRAY of VT_DISPATCH lets VBScript or VBA iterate it as an
    /// ordinary array. The length is the number of active alarms for the file and view.
    /// </summary>
    [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH)]
    [DispId(1)]
    [ComVisible(true)]
    IQWAlarm[] GetActiveAlarms(
        [MarshalAs(UnmanagedType.BStr), In] string applicationFile,
        [MarshalAs(UnmanagedType.BStr), In] string viewName);

    /// <summary>
    /// calculateTargetViewOnly is marshalled as VARIANT_BOOL, so a COM caller passes -1 for true
    /// and 0 for false.
    /// </summary>
    [DispId(2)]
    [ComVisible(true)]
    [return: MarshalAs(UnmanagedType.BStr)]
    string StartCurrentAlarmsCalculation(
        [MarshalAs(UnmanagedType.BStr), In] string applicationFile, 
        [MarshalAs(UnmanagedType.BStr), In] string targetViewName,
        [MarshalAs(UnmanagedType.VariantBool), In] bool calculateTargetViewOnly,
        [MarshalAs(UnmanagedType.BStr), In] string reason,
        [MarshalAs(UnmanagedType.BStr), In] string source);

    [DispId(3)]
    [ComVisible(true)]
    bool IsAlarmsCalculationStarted(
        [MarshalAs(UnmanagedType.BStr), In] string applicationFile, 
        [MarshalAs(UnmanagedType.BStr), In] string viewName);

    [DispId(4)]
    [ComVisible(true)]
    bool IsMessageInQueue(
        [MarshalAs(UnmanagedType.BStr), In] string messageId);

    /// <summary>
    /// Acknowledge takes no createdBy argument; Acknowledge2 at DispId 15 does.
    /// </summary>
    [DispId(5)]
    [ComVisible(true)]
    [return: MarshalAs(UnmanagedType.BStr)]
    string Acknowledge(
        [MarshalAs(UnmanagedType.BStr), In] string applicationFile,
        [MarshalAs(UnmanagedType.BStr), In] string alarmTriggerId,
        [MarshalAs(UnmanagedType.BStr), In] string acknowledgedBy,
        [MarshalAs(UnmanagedType.BStr), In] string comment);

    [DispId(6)]
    [ComVisible(true)]
    [return: MarshalAs(UnmanagedType.BStr)]
    string Comment(
        [MarshalAs(UnmanagedType.BStr), In] string applicationFile,
        [MarshalAs(UnmanagedType.BStr), In] string alarmTriggerId,
        [MarshalAs(UnmanagedType.BStr), In] string commentedBy,
        [MarshalAs(UnmanagedType.BStr), In] string comment);

    [DispId(7)]
    [ComVisible(true)]
    int GetActiveAlarmsCount(
        [MarshalAs(UnmanagedType.BStr), In] string applicationFile,
        [MarshalAs(UnmanagedType.BStr), In] string viewName);

    [DispId(8)]
    [ComVisible(true)]
    int GetRequiredAcknowledgmentCount(
        [MarshalAs(UnmanagedType.BStr), In] string applicationFile,
        [MarshalAs(UnmanagedType.BStr), In] string viewName);

    /// <summary>
    /// variableNo is a 32-bit I4, the same width as IQWVariableAlarmHistory.VariableNo.
    /// </summary>
    [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH)]
    [DispId(9)]
    [ComVisible(true)]
    IQWVariableAlarmHistory[] GetVariableAlarmHistory(
        [MarshalAs(UnmanagedType.BStr), In] string applicationFile,
        [MarshalAs(UnmanagedType.BStr), In] string viewName,
        [MarshalAs(UnmanagedType.I4), In] int variableNo);

    /// <summary>
    /// Only the start key is nullable, and a null arrives as a null BSTR. The end key is always
    /// expected.
    /// </summary>
    [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH)]
    [DispId(10)]
    [ComVisible(true)]
    IQWVariableAlarmHistory[] GetLogRecordsAlarmHistory(
        [MarshalAs(UnmanagedType.BStr), In] string applicationFile,
        [MarshalAs(UnmanagedType.BStr), In] string viewName,
        [MarshalAs(UnmanagedType.BStr), In] string? startLogRecordKey,
        [MarshalAs(UnmanagedType.BStr), In] string endLogRecordKey);

    /// <summary>
    /// Unlike IsAlarmsCalculationStarted, this check takes no view name, so it answers for the
    /// whole application file.
    /// </summary>
    [DispId(11)]
    [ComVisible(true)]
    bool IsAnyAlarmsCalculationStarted(
        [MarshalAs(UnmanagedType.BStr), In] string applicationFile);

    /// <summary>
    /// Takes no arguments and returns nothing, so a caller cannot learn from this call whether a
    /// process is running.
    /// </summary>
    [DispId(12)]
    [ComVisible(true)]
    void StartWorkerProcess();

    [DispId(13)]
    [ComVisible(true)]
    bool IsAlarmsEnabled();

    /// <summary>
    /// qwRepository and qwSelect arrive as nullable IDispatch references, and applicationFile and
    /// targetViewName name the target as in the other calls.
    /// </summary>
    [DispId(14)]
    [ComVisible(true)]
    [return: MarshalAs(UnmanagedType.BStr)]
    string CalculateAlarms(
        [MarshalAs(UnmanagedType.IDispatch), In] object? qwRepository,
        [MarshalAs(UnmanagedType.IDispatch), In] object? qwSelect,
        [MarshalAs(UnmanagedType.BStr), In] string applicationFile,
        [MarshalAs(UnmanagedType.BStr), In] string targetViewName,
        [MarshalAs(UnmanagedType.BStr), In] string reason,
        [MarshalAs(UnmanagedType.BStr), In] string source);

    /// <summary>
    /// createdBy sits between alarmTriggerId and acknowledgedBy, so positional callers moving from
    /// Acknowledge must insert it in that slot.
    /// </summary>
    [DispId(15)]
    [ComVisible(true)]
    [return: MarshalAs(UnmanagedType.BStr)]
    string Acknowledge2(
        [MarshalAs(UnmanagedType.BStr), In] string applicationFile,
        [MarshalAs(UnmanagedType.BStr), In] string alarmTriggerId,
        [MarshalAs(UnmanagedType.BStr), In] string createdBy,
        [MarshalAs(UnmanagedType.BStr), In] string acknowledgedBy,
        [MarshalAs(UnmanagedType.BStr), In] string comment);

    /// <summary>
    /// Takes the same arguments as CalculateAlarms, plus an applicationVariables IDispatch placed
    /// after targetViewName.
    /// </summary>
    [DispId(16)]
    [ComVisible(true)]
    [return: MarshalAs(UnmanagedType.BStr)]
    string CalculateAlarmsForVariables(
        [MarshalAs(UnmanagedType.IDispatch), In] object? qwRepository,
        [MarshalAs(UnmanagedType.IDispatch), In] object? qwSelect,
        [MarshalAs(UnmanagedType.BStr), In] string applicationFile,
        [MarshalAs(UnmanagedType.BStr), In] string targetViewName,
        [MarshalAs(UnmanagedType.IDispatch), In] object? applicationVariables,
        [MarshalAs(UnmanagedType.BStr), In] string reason,
        [MarshalAs(UnmanagedType.BStr), In] string source);

    [DispId(17)]
    [ComVisible(true)]
    bool HasUnacknowledgedAlarms(
        [MarshalAs(UnmanagedType.BStr), In] string applicationFile,
        [MarshalAs(UnmanagedType.BStr), In] string viewName,
        [MarshalAs(UnmanagedType.I4), In] int variableNo);

    /// <summary>
    /// recordKey is placed before variableNo. Otherwise the argument list matches
    /// HasUnacknowledgedAlarms.
    /// </summary>
    [DispId(18)]
    [ComVisible(true)]
    bool HasUnacknowledgedAlarmsForRecord(
        [MarshalAs(UnmanagedType.BStr), In] string applicationFile,
        [MarshalAs(UnmanagedType.BStr), In] string viewName,
        [MarshalAs(UnmanagedType.BStr), In] string recordKey,
        [MarshalAs(UnmanagedType.I4), In] int variableNo);

    /// <summary>
    /// take is an I4. before and after are nullable BSTRs, so either bound can be left out as null.
    /// </summary>
    [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH)]
    [DispId(19)]
    [ComVisible(true)]
    IQWVariableAlarmHistory[] GetVariableAlarmHistoryFiltered(
        [MarshalAs(UnmanagedType.BStr), In] string applicationFile,
        [MarshalAs(UnmanagedType.BStr), In] string viewName,
        [MarshalAs(UnmanagedType.I4), In] int variableNo,
        [MarshalAs(UnmanagedType.I4), In] int take,
        [MarshalAs(UnmanagedType.BStr), In] string? before,
        [MarshalAs(UnmanagedType.BStr), In] string? after);
}
