using System.Runtime.InteropServices;

namespace PELTENOR.Interop.FileWatcher;

/// <summary>
/// Dual interface with fixed DispIds. Script pages drive it by polling instead of subscribing to
/// events.
/// </summary>
[ComVisible(true)]
[Guid("02A3C411-F9A6-4200-9114-63A823B66BC7")]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface IQWFileWatcher
{
    /// <summary>
    /// Gets or sets the file name to monitor for changes
    /// </summary>
    [DispId(1)]
    string FileName { get; set; }

    /// <summary>
    /// Gets or sets the interval: Kept for human readability, but functionally ignored. The JS/VB watcher script relies on the HTML page to poll BTW.ConsumeChanged() every X seconds where X is expected to match RefreshIntervalSeconds.
    /// </summary>
    [DispId(2)]
    int RefreshIntervalSeconds { get; set; }

    [DispId(3)]
    bool IsRunning { get; }

    [DispId(4)]
    void StartWatcher();

    [DispId(5)]
    void StopWatcher();

    [DispId(6)]
    void PauseWatcher();

    [DispId(7)]
    void ResumeWatcher();

    /// <summary>
    /// Call this on the page's own timer. The RefreshIntervalSeconds property has no effect on how
    /// often changes are checked.
    /// </summary>
    [DispId(8)]
    bool ConsumeChanged();

    [DispId(9)]
    void Close();
}
