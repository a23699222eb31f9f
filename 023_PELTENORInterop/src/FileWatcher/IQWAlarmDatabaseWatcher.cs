/*
 * Declares a dual COM interface that watches an alarm database file, optionally narrowed by
 * ViewName. It offers start, stop, pause and resume controls, and ConsumeChanged returns a bool
 * for a polling caller. Close is a separate member from StopWatcher.
 */
using System.Runtime.InteropServices;

namespace PELTENOR.Interop.FileWatcher;

[ComVisible(true)]
[Guid("DB5F4567-49BD-4B0E-B19B-25B2EA98C864")]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface IQWAlarmDatabaseWatcher
{
    [DispId(1)]
    string DatabaseFileName { get; set; }

    [DispId(2)]
    string? ViewName { get; set; }

    [DispId(3)]
    int RefreshIntervalSeconds { get; set; }

    [DispId(4)]
    bool IsRunning { get; }

    [DispId(5)]
    void StartWatcher();

    [DispId(6)]
    void StopWatcher();

    [DispId(7)]
    void PauseWatcher();

    [DispId(8)]
    void ResumeWatcher();

    [DispId(9)]
    bool ConsumeChanged();

    [DispId(10)]
    void Close();
}
