using QW.Logging;

using System;
using System.IO;
using System.Threading;

namespace PELTENOR.AgentService
{
    internal sealed class CommandFileMonitor : IDisposable
    {
        /// <summary>
        /// Rescan runs every 10 seconds to catch files the watcher missed, for example after a
        /// buffer overflow.
        /// </summary>
        private const int RESCAN_INTERVAL_SECONDS = 10;

        private static readonly QWLogger _logger = new QWLogger(typeof(CommandFileMonitor));

        private readonly string _commandDirectory;
        private readonly Action<WorkerCommands> _onCommand;

        private FileSystemWatcher _watcher;
        private Timer _rescanTimer;
        private int _disposed;
        private int _scanRunning;
        private int _rescanRunning;
        private readonly object _stateLock = new object();
        private readonly object _handleLock = new object();
        private bool _running;

        /// <summary>
        /// Initializes a new instance of the <see cref="CommandFileMonitor"/> class.
        /// </summary>
        /// <param name="onCommand">Callback to invoke when a command file is detected.</param>
        public CommandFileMonitor(Action<WorkerCommands> onCommand)
        {
            var baseDir = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
            // Under the machine-wide ProgramData folder, so a user and the service both reach the
            // same directory.
            _commandDirectory = Path.Combine(baseDir, "Lorvilor", "QW6", "AgentService", "Commands");
            _onCommand = onCommand ?? throw new ArgumentNullException(nameof(onCommand));

            // Created up front because FileSystemWatcher throws on a missing directory.
            Directory.CreateDirectory(_commandDirectory);

            _watcher = new FileSystemWatcher(_commandDirectory, "*.qwa")
            {
                NotifyFilter = NotifyFilters.FileName
                             | NotifyFilters.LastWrite
                             | NotifyFilters.CreationTime
            };
            _watcher.Created += OnFileChangedOrCreated;
            _watcher.Changed += OnFileChangedOrCreated;
            _watcher.Renamed += OnFileRenamed;
            _watcher.Error += OnWatcherError;

            // Created stopped; Start arms it only after the first scan.
            _rescanTimer = new Timer(RescanCommandDirectory, null, Timeout.Infinite, Timeout.Infinite);
        }

        /// <summary>
        /// Enables the FileSystemWatcher for monitoring command files.
        /// </summary>
        private void EnableWatcher()
        {
            if (_watcher == null)
            {
                return;
            }

            if (!_watcher.EnableRaisingEvents)
            {
                _watcher.EnableRaisingEvents = true;
            }
        }

        /// <summary>
        /// Disables the FileSystemWatcher for monitoring command files.
        /// </summary>
        private void DisableWatcher()
        {
            if (_watcher == null)
            {
                return;
            }

            if (_watcher.EnableRaisingEvents)
            {
                _watcher.EnableRaisingEvents = false;
            }
        }

        /// <summary>
        /// Enables the timer for periodic rescanning of the command directory.
        /// </summary>
        private void EnableRescanTimer()
        {
            // Period and due time are both 10 seconds.
            _rescanTimer?.Change(TimeSpan.FromSeconds(RESCAN_INTERVAL_SECONDS), TimeSpan.FromSeconds(RESCAN_INTERVAL_SECONDS));
        }

        /// <summary>
        /// Disables the timer for periodic rescanning of the command directory.
        /// </summary>
        private void DisableRescanTimer()
        {
            _rescanTimer?.Change(Timeout.Infinite, Timeout.Infinite);
        }

        /// <summary>
        /// Starts monitoring the command directory for command files.
        /// </summary>
        public void Start()
        {
            _logger.LogInfo("[{name}] Starting command file monitor on directory: {directory}", nameof(Start), _commandDirectory);
            lock (_stateLock)
            {
                _running = true;
            }

            // Initial scan in case a command file was created while the monitor was not running.
            ScanCommandDirectoryOnce();

            EnableWatcher();
            EnableRescanTimer();
        }

        /// <summary>
        /// Stops monitoring the command directory for command files.
        /// </summary>
        public void Stop()
        {
            _logger.LogInfo("[{name}] Stopping command file monitor.", nameof(Stop));
            lock (_stateLock)
            {
                _running = false;
                DisableWatcher();
                DisableRescanTimer();
            }
        }

        /// <summary>
        /// Called when a file is created or changed in the command directory.
        /// </summary>
        /// <param name="e">File system event arguments.</param>
        private void OnFileEventOccurred(FileSystemEventArgs e)
        {
            // Atomic read only. Events that come while a scan runs are dropped, since that scan or
            // the next rescan picks up the file.
            if (Interlocked.CompareExchange(ref _scanRunning, 1, 1) == 1)
            {
                _logger.LogWarning("[{name}] Scan already in progress, skipping.", nameof(OnFileEventOccurred));
                return;
            }

            _logger.LogInfo("[{name}] Detected file event '{type}' for '{file}'", 
                nameof(OnFileEventOccurred),
                e.ChangeType.ToString(),
                e.FullPath);

            TryHandleFile(e.FullPath);
        }

        /// <summary>
        /// Event handler for file changed or created event.
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">File system event arguments.</param>
        private void OnFileChangedOrCreated(object sender, FileSystemEventArgs e)
        {
            OnFileEventOccurred(e);
        }

        /// <summary>
        /// Event handler for file renamed event.
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">File system event arguments.</param>
        private void OnFileRenamed(object sender, RenamedEventArgs e)
        {
            OnFileEventOccurred(e);
        }

        /// <summary>
        /// Event handler for file system watcher error event.
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">File system error event arguments.</param>
        private void OnWatcherError(object sender, ErrorEventArgs e)
        {
            _logger.LogError("[{name}] File system watcher error occurred: {error}", nameof(OnWatcherError), e.GetException().Message);
            // Runs on the watcher's error thread; the watcher may be broken, so a scan recovers
            // any missed command.
            RescanCommandDirectory(null);
        }

        /// <summary>
        /// Rescans the command directory.<br/>
        /// </summary>
        /// <param name="state">State object (not used).</param>
        private void RescanCommandDirectory(object state)
        {
            // Timer callbacks can overlap on pool threads; this lock keeps a single rescan at a
            // time.
            if (Interlocked.Exchange(ref _rescanRunning, 1) == 1)
            {
                _logger.LogWarning("[{name}] Rescan already in progress, skipping.", nameof(RescanCommandDirectory));
                return;
            }

            try
            {
                // Pausing the timer during the scan keeps ticks from piling up; it is re-armed for
                // a full interval afterwards.
                DisableRescanTimer();
                ScanCommandDirectoryOnce();
            }
            finally
            {
                Interlocked.Exchange(ref _rescanRunning, 0);
                lock (_stateLock)
                {
                    if (_running)
                    {
                        EnableRescanTimer();
                    }
                }
            }
        }

        /// <summary>
        /// Scans the command directory for command files and processes them.<br/>
        /// </summary>
        private void ScanCommandDirectoryOnce()
        {
            if (Interlocked.Exchange(ref _scanRunning, 1) == 1)
            {
                _logger.LogWarning("[{name}] Scan already in progress, skipping.", nameof(ScanCommandDirectoryOnce));
                return;
            }

            try
            {
                // The watcher is off while the directory is scanned, so deleting handled files
                // does not raise events back into this monitor.
                DisableWatcher();
                if (!Directory.Exists(_commandDirectory))
                {
                    _logger.LogWarning("[{name}] Command directory does not exist: {directory}", nameof(ScanCommandDirectoryOnce), _commandDirectory);
                    return;
                }

                // GetFiles uses the 8.3 short-name rules, so "*.qwa" can also match longer
                // extensions starting with .qwa; MapFileToCommand still accepts only the two exact
                // names.
                foreach (var file in Directory.GetFiles(_commandDirectory, "*.qwa"))
                {
                    TryHandleFile(file);
                }
            }
            catch (IOException ex)
            {
                _logger.LogError(ex, "[{name}] Error accessing command directory: {directory}", nameof(ScanCommandDirectoryOnce), _commandDirectory);
            }
            finally
            {
                lock (_stateLock)
                {
                    if (_running)
                    {
                        EnableWatcher();
                    }
                }
                Interlocked.Exchange(ref _scanRunning, 0);
            }
        }

        /// <summary>
        /// Tries to handle a command file.
        /// </summary>
        /// <param name="fullPath">Full path to the command file.</param>
        private void TryHandleFile(string fullPath)
        {
            var fileName = Path.GetFileName(fullPath);
            if (string.IsNullOrEmpty(fileName))
            {
                return;
            }

            var command = MapFileToCommand(fileName);
            // Unknown .qwa files are neither handled nor deleted; they stay and are rescanned
            // every interval.
            if (command == null)
            {
                return;
            }

            lock (_handleLock)
            {
                if (!File.Exists(fullPath))
                {
                    return;
                }

                try
                {
                    _onCommand(command.Value);
                }
                catch (Exception ex)
                {
                    _logger.LogError(ex, "[{name}] Error handling command file: {file}", nameof(TryHandleFile), fullPath);
                }
                finally
                {
                    // Best-effort cleanup: we want commands to be "edge-triggered" (one-shot).
                    // If deletion fails, we log but do not crash the service.
                    if (!TryDeleteFile(fullPath))
                    {
                        _logger.LogWarning("[{name}] Failed to delete command file: {file}", nameof(TryHandleFile), fullPath);
                    }
                }
            }
        }

        /// <summary>
        /// Maps a command file name to a worker command.
        /// </summary>
        /// <param name="fileName">File name of the command file.</param>
        private WorkerCommands? MapFileToCommand(string fileName)
        {
            if (fileName.Equals("shutdown.qwa", StringComparison.OrdinalIgnoreCase))
            {
                return WorkerCommands.Shutdown;
            }

            if (fileName.Equals("flushcache.qwa", StringComparison.OrdinalIgnoreCase))
            {
                return WorkerCommands.FlushCache;
            }

            // Unknown .qwa -> ignore (forward compatibility: ignore unknown top-level files)
            return null;
        }

        /// <summary>
        /// Attempts to delete a file.
        /// </summary>
        /// <param name="fullPath">Full path to the file.</param>
        /// <returns>True if the file was deleted or does not exist, false otherwise.</returns>
        private static bool TryDeleteFile(string fullPath)
        {
            try
            {
                // A file already removed, for example by a duplicate event, counts as success.
                if (File.Exists(fullPath))
                {
                    File.Delete(fullPath);
                }

                return true;
            }
            catch (IOException iox)
            {
                _logger.LogError(iox, "[{name}] Error deleting file: {file}", nameof(TryDeleteFile), fullPath);
                return false;
            }
            catch (UnauthorizedAccessException uex)
            {
                _logger.LogError(uex, "[{name}] Access denied when deleting file: {file}", nameof(TryDeleteFile), fullPath);
                return false;
            }
        }

        /// <summary>
        /// Disposes the command file monitor.<br/>
        /// Stops monitoring and releases resources.<br/>
        /// </summary>
        public void Dispose()
        {
            // Dispose runs at most once, even when called from several threads.
            if (Interlocked.Exchange(ref _disposed, 1) == 1)
            {
                return; // Already disposed
            }

            // Events and ticks stop before disposal, but a callback already running may still
            // finish afterwards.
            Stop();

            _watcher?.Dispose();
            _rescanTimer?.Dispose();

            _watcher = null;
            _rescanTimer = null;
        }
    }
}
