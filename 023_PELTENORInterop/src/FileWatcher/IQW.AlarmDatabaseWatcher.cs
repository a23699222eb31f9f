/*
 * Declares the late-bound COM contract for the alarm database watcher. Callers bind through
 * IDispatch by the dispatch IDs listed here, so renumbering or reusing an ID breaks existing
 * callers.
 */
using System.Runtime.InteropServices;

namespace PELTENOR.Interop.FileWatcher
{
    [ComVisible(true)]
    [Guid("A98735FC-1FB4-4CD3-AA88-B51F7D825BD6")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IQWAlarmDatabaseWatcher
    {
        string DatabaseFileName { [DispId(1)] get; [DispId(2)] set; }
        string ViewName { [DispId(3)] get; [DispId(4)] set; }
        int RefreshIntervalSeconds { [DispId(5)] get; [DispId(6)] set; }
        bool IsRunning { [DispId(7)] get; }
        [DispId(8)] void StartWatcher();
        [DispId(9)] void StopWatcher();
        [DispId(10)] void PauseWatcher();
        [DispId(11)] void ResumeWatcher();
        [DispId(12)] bool ConsumeChanged();
        [DispId(13)] void Close();
    }
}
