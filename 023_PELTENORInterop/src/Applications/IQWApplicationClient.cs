using System.Runtime.InteropServices;

namespace PELTENOR.Interop.Applications;

/// <summary>
/// Dual interface, so it is callable both early-bound through the vtable and late-bound through
/// IDispatch. Any change to member order breaks vtable callers.
/// </summary>
[ComVisible(true)]
[Guid("A1B2C3D4-E5F6-4789-ABCD-0E1F2A3B4C5D")]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface IQWApplicationClient
{
    /// <summary>
    /// Records a log sheet entry change (Create/Update/Delete) and triggers alarm recalculation if needed.
    /// </summary>
    /// <param name="applicationFile">Full path to .qwd file</param>
    /// <param name="logSheetKey">Log sheet key (as string)</param>
    /// <param name="action">Create, Update, or Delete</param>
    /// <param name="userName">User who performed the action</param>
    /// <param name="computerName">Machine/computer name</param>
    /// <param name="source">Origin of the change (e.g., API, LegacyCOM)</param>
    /// <param name="changeDetailsCSV">Pipe-delimited format: "var1_no=value1|var2_no=value2|..."</param>
    [DispId(1)]
    [ComVisible(true)]
    string RecordLogSheetEntryChange(
        [MarshalAs(UnmanagedType.BStr), In] string applicationFile,
        [MarshalAs(UnmanagedType.BStr), In] string logSheetKey,
        [MarshalAs(UnmanagedType.BStr), In] string action,
        [MarshalAs(UnmanagedType.BStr), In] string userName,
        [MarshalAs(UnmanagedType.BStr), In] string computerName,
        [MarshalAs(UnmanagedType.BStr), In] string source,
        [MarshalAs(UnmanagedType.BStr), In] string changeDetailsCSV);

    /// <summary>
    /// Runs all open application tasks for the specified application database.
    /// </summary>
    /// <param name="applicationFile">Full path to .qwd file</param>
    /// <param name="userName">User who initiated the tasks</param>
    /// <param name="computerName">Machine/computer name</param>
    /// <param name="source">Origin of the task execution (e.g., API, LegacyCOM)</param>
    [DispId(2)]
    [ComVisible(true)]
    string RunOpenApplicationTasks(
        [MarshalAs(UnmanagedType.BStr), In] string applicationFile,
        [MarshalAs(UnmanagedType.BStr), In] string userName,
        [MarshalAs(UnmanagedType.BStr), In] string computerName,
        [MarshalAs(UnmanagedType.BStr), In] string source);

    /// <summary>
    /// Purges a specific log sheet record, removing associated change history and recalculating alarms as needed.
    /// </summary>
    /// <param name="applicationFile">Full path to .qwd file</param>
    /// <param name="logSheetKey">Log sheet key (as string)</param>
    /// <param name="userName">User who initiated the purge</param>
    /// <param name="computerName">Machine/computer name</param>
    /// <param name="source">Origin of the purge operation (e.g., API, LegacyCOM)</param>
    [DispId(3)]
    [ComVisible(true)]
    string PurgeLogSheetRecord(
        [MarshalAs(UnmanagedType.BStr), In] string applicationFile,
        [MarshalAs(UnmanagedType.BStr), In] string logSheetKey,
        [MarshalAs(UnmanagedType.BStr), In] string userName,
        [MarshalAs(UnmanagedType.BStr), In] string computerName,
        [MarshalAs(UnmanagedType.BStr), In] string source);

    /// <summary>
    /// Checks if Cell Mode is enabled for the specified application.
    /// </summary>
    [DispId(4)]
    [ComVisible(true)]
    bool IsCellModeEnabled(
        [MarshalAs(UnmanagedType.BStr), In] string applicationFile);

    /// <summary>
    /// Checks if alarms should be recalculated on Edit Mode (alarms on save) is enabled for the specified application.
    /// </summary>
    [DispId(5)]
    [ComVisible(true)]
    bool IsAlarmsRecalculatedOnEditModeEnabled(
        [MarshalAs(UnmanagedType.BStr), In] string applicationFile);

    /// <summary>
    /// Gets the RecordIdentifierVariable number for the specified application.
    /// </summary>
    [DispId(6)]
    [ComVisible(true)]
    int GetRecordIdentifierVariable(
        [MarshalAs(UnmanagedType.BStr), In] string applicationFile);
}
