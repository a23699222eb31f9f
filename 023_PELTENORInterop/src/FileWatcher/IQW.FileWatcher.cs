/*
 * Declares the late-bound COM contract for the single-file watcher, reached through IDispatch. Its
 * dispatch IDs differ from the alarm watcher's for members with the same names, for example
 * RefreshIntervalSeconds uses 3 and 4 here.
 */
using System.Runtime.InteropServices;

namespace PELTENOR.Interop.FileWatcher
{
    [ComVisible(true)]
    [Guid("6A3A439D-8E44-45D5-BF4C-8A3DF7D64F5D")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IQWFileWatcher
    {
        string FileName { [DispId(1)] get; [DispId(2)] set; }
        int RefreshIntervalSeconds { [DispId(3)] get; [DispId(4)] set; }
        bool IsRunning { [DispId(5)] get; }
        [DispId(6)] void StartWatcher();
        [DispId(7)] void StopWatcher();
        [DispId(8)] void PauseWatcher();
        [DispId(9)] void ResumeWatcher();
        [DispId(10)] bool ConsumeChanged();
        [DispId(11)] void Close();
    }
}
