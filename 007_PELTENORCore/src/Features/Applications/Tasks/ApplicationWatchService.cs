/*
 * Watches registered application files and a shared rules file, and schedules alarm-trigger
 * cleanup when they change. The process-wide singleton starts a worker task and a network polling
 * task on creation. Local files are observed by one FileSystemWatcher per directory and network
 * files by 30-second snapshots, both feeding one blocking queue. The single worker drops repeats
 * within 250 ms, prunes vanished local registrations and routes each message to the rules-file or
 * view-configuration handler. Dispose, also hooked to process exit and domain unload, stops
 * everything for good.
 */
using PELTENOR.Core.Features.Alarms.Tasks;
using PELTENOR.LegacyCOM.Interop.QWAccess60;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using System.Threading.Tasks;

namespace PELTENOR.Core.Features.Applications.Tasks;

internal sealed class ApplicationWatchService : IDisposable
{
    private static readonly PELTENOR.Logging.QWLogger _logger = new(typeof(ApplicationWatchService));
    /// <summary>
    /// ExecutionAndPublication guarantees the private constructor, and so Start, runs once even if
    /// several threads touch Instance first.
    /// </summary>
    private static readonly Lazy<ApplicationWatchService> _lazy =
        new(() => new ApplicationWatchService(), LazyThreadSafetyMode.ExecutionAndPublication);
    /// <summary>
    /// Created on first access and then shared by Start and ProcessRulesFileChange, which both take
    /// the rules file path from it.
    /// </summary>
    private static readonly Lazy<Configuration.Options.SharedConfigOptions> _sharedConfig
        = new(() => Configuration.Options.SharedConfigOptions.Create());

    internal static ApplicationWatchService Instance => _lazy.Value;

    /// <summary>
    /// Serialises Start and Dispose; _disposed is volatile so Enqueue and RegisterApplication can
    /// read it without taking the lock.
    /// </summary>
    private readonly object _lifecycleLock = new object();
    private volatile bool _disposed;

    /// <summary>
    /// Network paths get no FileSystemWatcher, so their changes are noticed only at this interval,
    /// up to about 30 seconds late.
    /// </summary>
    private const int NETWORK_POLL_INTERVAL_SECONDS = 30;

    // Worker loop dedupe + cleanup constants
    private const int WORKERLOOP_DEDUP_WINDOW_MS = 250;
    /// <summary>
    /// Dedupe entries older than this many minutes are removed, but only when the message count
    /// reaches a multiple of the next constant.
    /// </summary>
    private const int WORKERLOOP_CLEANUP_MINUTES = 5;
    private const int WORKERLOOP_CLEANUP_EVERY_N_MESSAGES = 500;

    /// <summary>
    /// Created together in Start and released in Dispose; both tasks receive this token, so
    /// cancelling it ends both loops.
    /// </summary>
    private CancellationTokenSource _cts;
    private BlockingCollection<FileEventMessage> _queue;
    private Task _worker;
    private Task _networkPoller;

    // registered application file paths -> presence flag (value unused)
    private readonly ConcurrentDictionary<string, byte> _watchedApplications
        = new ConcurrentDictionary<string, byte>(StringComparer.OrdinalIgnoreCase);

    // watched files (the exact full paths you want to monitor)
    private readonly ConcurrentDictionary<string, byte> _watchedFiles
        = new ConcurrentDictionary<string, byte>(StringComparer.OrdinalIgnoreCase);

    // directory watchers keyed by directory path
    private readonly ConcurrentDictionary<string, FileSystemWatcher> _dirWatchers
        = new ConcurrentDictionary<string, FileSystemWatcher>(StringComparer.OrdinalIgnoreCase);

    // network-file polling state: path -> last snapshot
    private readonly ConcurrentDictionary<string, NetworkFileState> _networkFiles
        = new ConcurrentDictionary<string, NetworkFileState>(StringComparer.OrdinalIgnoreCase);

    /// <summary>
    /// Runs inside the Lazy factory, so the first Instance access starts both background tasks and
    /// registers the rules file before any application can be registered.
    /// </summary>
    private ApplicationWatchService()
    {
        Start();

        AppDomain.CurrentDomain.ProcessExit += OnProcessExit;
        AppDomain.CurrentDomain.DomainUnload += OnDomainUnload;
    }

    /// <summary>
    /// Watches the view configuration file belonging to an application, keyed by its template path.
    /// Temp-folder paths are skipped, and a path that cannot be made absolute is logged and
    /// dropped. Registering the same application twice is harmless because TryAdd ignores
    /// duplicates. Throws once Dispose has run.
    /// </summary>
    internal void RegisterApplication(string applicationFilePath)
    {
        if(_disposed)
        {
            throw new ObjectDisposedException(nameof(ApplicationWatchService));
        }

        if(string.IsNullOrWhiteSpace(applicationFilePath))
        {
            return;
        }

        if(Shared.PathUtils.IsFileInTempFolder(applicationFilePath))
        {
            _logger.LogWarning("[{name}] Application file path '{applicationFilePath}' is in a temporary folder, skipping registration.", new object[] { nameof(RegisterApplication), applicationFilePath });
            return;
        }

        applicationFilePath = applicationFilePath.ToApplicationTemplateFilePath();

        if(!Shared.PathUtils.TryGetFullPath(applicationFilePath, out string appFilePath))
        {
            _logger.LogError("[{name}] Application file path '{applicationFilePath}' invalid", new object[] { nameof(RegisterApplication), applicationFilePath });
            return;
        }

        _logger.LogDebug("[{name}] Registering application file for watching: {applicationFilePath}", new object[] { nameof(RegisterApplication), appFilePath });

        // The key is the full template path, which ProcessApplicationFileChange later compares
        // with the template path derived from a full view configuration path.
        _watchedApplications.TryAdd(appFilePath, 0);

        // Monitor the view configuration file.
        RegisterWatchedFile(applicationFilePath.ToViewConfigurationFilePath());
    }

    /// <summary>
    /// Adds one exact path to the watched set and picks how it is observed: a polling snapshot for
    /// network paths, or the shared watcher of its directory for local ones. It then enqueues a
    /// Registered message, which the worker dedupes and logs but does not act on.
    /// </summary>
    private void RegisterWatchedFile(string fileName)
    {
        if(string.IsNullOrWhiteSpace(fileName))
        {
            return;
        }

        if(!Shared.PathUtils.TryGetFullPath(fileName, out string filePath))
        {
            return;
        }

        _watchedFiles.TryAdd(filePath, 0);

        if(Shared.PathUtils.IsNetworkPath(filePath))
        {
            // This snapshot is the baseline; only later differences raise events, so a file's
            // state at registration never counts as a change.
            _networkFiles.TryAdd(filePath, NetworkFileState.FromCurrent(filePath));
        }
        else
        {
            string directory = Shared.PathUtils.GetDirectoryNameSafe(filePath);
            if(string.IsNullOrWhiteSpace(directory))
            {
                return;
            }

            // One watcher serves every watched file in the directory; OnFsEvent filters out events
            // for the other files in it.
            EnsureDirectoryWatcher(directory);
        }

        Enqueue(new FileEventMessage(FileEventKind.Registered, filePath, null));
    }

    private void Start()
    {
        _logger.LogInfo("[{name}] Starting {service}", new object[] { nameof(Start), "ApplicationWatchService" });
        lock(_lifecycleLock)
        {
            if(_disposed)
            {
                throw new ObjectDisposedException(nameof(ApplicationWatchService));
            }

            // Makes Start idempotent; the constructor is its only caller, and after Dispose the
            // check above throws first.
            if(_cts != null)
            {
                return;
            }

            _cts = new CancellationTokenSource();
            // A ConcurrentQueue keeps messages in arrival order for the single worker.
            _queue = new BlockingCollection<FileEventMessage>(new ConcurrentQueue<FileEventMessage>());

            // LongRunning gives each loop its own thread rather than holding a pool thread for the
            // service's lifetime.
            _worker = Task.Factory.StartNew(() => WorkerLoop(_cts.Token),
                _cts.Token, TaskCreationOptions.LongRunning, TaskScheduler.Default);

            _networkPoller = Task.Factory.StartNew(() => NetworkPollLoop(_cts.Token),
                _cts.Token, TaskCreationOptions.LongRunning, TaskScheduler.Default);

            // now that _queue exists we can safely register an initial watched file
            try { RegisterWatchedFile(_sharedConfig?.Value?.System?.RulesFile); }
            catch(Exception ex) { _logger.LogError(ex, "[{name}] Error registering rules file for watching", new object[] { nameof(Start) }); }
        }
    }

    private void EnsureDirectoryWatcher(string directory)
    {
        // GetOrAdd keeps one watcher per directory. Handlers are wired before EnableRaisingEvents,
        // so no event can fire before they are attached.
        _dirWatchers.GetOrAdd(directory, dir =>
        {
            // Non-recursive and matching every file name; the notify filter covers creation,
            // renames, size and write changes, which OnFsEvent and OnRenamed turn into messages.
            var fsw = new FileSystemWatcher(dir)
            {
                IncludeSubdirectories = false,
                Filter = "*.*",
                NotifyFilter = NotifyFilters.FileName | NotifyFilters.Size | NotifyFilters.LastWrite | NotifyFilters.CreationTime
            };

            fsw.Created += OnFsEvent;
            fsw.Changed += OnFsEvent;
            fsw.Deleted += OnFsEvent;
            fsw.Renamed += OnRenamed;
            fsw.Error += OnWatcherError;
            fsw.EnableRaisingEvents = true;

            return fsw;
        });
    }

    /// <summary>
    /// Runs on the watcher's thread and only filters and enqueues, leaving all real work to the
    /// worker. Matching is case-insensitive because _watchedFiles uses OrdinalIgnoreCase.
    /// </summary>
    private void OnFsEvent(object sender, FileSystemEventArgs e)
    {
        if(e == null || string.IsNullOrWhiteSpace(e.FullPath))
        {
            return;
        }

        if(!_watchedFiles.ContainsKey(e.FullPath))
        {
            return;
        }

        // Network paths are handled by polling
        if(Shared.PathUtils.IsNetworkPath(e.FullPath))
        {
            return;
        }

        FileEventKind kind = MapKind(e.ChangeType);
        Enqueue(new FileEventMessage(kind, e.FullPath, null));
    }

    /// <summary>
    /// A rename away from a watched name keeps the watch on that name, since an editor that saves
    /// by renaming the original away writes the new file there, and also watches the new name; a
    /// rename onto a watched name is reported as that file changing.
    /// </summary>
    private void OnRenamed(object sender, RenamedEventArgs e)
    {
        // Both branches enqueue a Renamed message with the new name as FullPath. Such messages
        // trigger cleanup only when that path is the rules file, since
        // ProcessApplicationFileChange acts on Changed messages alone.
        if(e == null)
        {
            return;
        }

        // rename FROM source
        if(!string.IsNullOrWhiteSpace(e.OldFullPath) && _watchedFiles.ContainsKey(e.OldFullPath))
        {
            if(!string.IsNullOrWhiteSpace(e.FullPath))
            {
                _watchedFiles.TryAdd(e.FullPath ?? string.Empty, 0);

                // add a network snapshot for the new name if needed
                if(Shared.PathUtils.IsNetworkPath(e.FullPath))
                {
                    // Only the new name gets a snapshot here; the polling loop then treats it like
                    // any other network file.
                    _networkFiles.TryAdd(e.FullPath, NetworkFileState.FromCurrent(e.FullPath));
                }
                Enqueue(new FileEventMessage(FileEventKind.Renamed, e.FullPath, e.OldFullPath));
            }
        }
        else if(!string.IsNullOrWhiteSpace(e.FullPath) && _watchedFiles.ContainsKey(e.FullPath))
        {
            // renamed TO watched file (target)
            Enqueue(new FileEventMessage(FileEventKind.Renamed, e.FullPath, e.OldFullPath));
        }
    }

    /// <summary>
    /// Toggling EnableRaisingEvents is the restart attempt. A FileNotFoundException, thrown when
    /// the directory is gone, removes and disposes the watcher, so its files go unobserved until a
    /// file there is registered again. Any other failure is logged and the watcher is left as it
    /// is.
    /// </summary>
    private void OnWatcherError(object sender, ErrorEventArgs e)
    {
        if(sender is not FileSystemWatcher watcher)
        {
            return;
        }

        // try simple restart, or remove watcher if persistent
        try
        {
            watcher.EnableRaisingEvents = false;
            watcher.EnableRaisingEvents = true;
        }
        catch(FileNotFoundException)
        {
            // if cannot enable raising events, dispose and remove
            try
            {
                string path = watcher.Path;

                // Removal is keyed by the watcher's own path, so a watcher already taken out by
                // Dispose is not disposed twice here.
                if(_dirWatchers.TryRemove(path, out FileSystemWatcher existing))
                {
                    existing.EnableRaisingEvents = false;
                    existing.Created -= OnFsEvent;
                    existing.Changed -= OnFsEvent;
                    existing.Deleted -= OnFsEvent;
                    existing.Renamed -= OnRenamed;
                    existing.Error -= OnWatcherError;
                    existing.Dispose();

                    _logger.LogWarning("[{name}] Directory watcher removed due to FileNotFoundException: {directory}", new object[] { nameof(OnWatcherError), path });
                }
            }
            catch(Exception ex)
            {
                _logger.LogError(ex, "[{name}] Error removing FileSystemWatcher", new object[] { nameof(OnWatcherError) });
                // ignore
            }
        }
        catch(Exception ex)
        {
            _logger.LogError(ex, "[{name}] Error restarting FileSystemWatcher", new object[] { nameof(OnWatcherError) });
        }
    }

    /// <summary>
    /// Renamed events go through OnRenamed instead, so the default arm only covers values not
    /// listed above.
    /// </summary>
    private static FileEventKind MapKind(WatcherChangeTypes t)
    {
        return t switch
        {
            WatcherChangeTypes.Created => FileEventKind.Created,
            WatcherChangeTypes.Changed => FileEventKind.Changed,
            WatcherChangeTypes.Deleted => FileEventKind.Deleted,
            _ => FileEventKind.Changed
        };
    }

    /// <summary>
    /// If Dispose completes adding after the _disposed check, Add throws; the message is then
    /// logged and dropped, so the watcher or poller thread sees no exception.
    /// </summary>
    private void Enqueue(FileEventMessage msg)
    {
        try
        {
            if(_disposed)
            {
                return;
            }
            _queue.Add(msg);
        }
        catch(Exception ex)
        {
            _logger.LogError(ex, "[{name}] Error adding message to queue", new object[] { nameof(Enqueue) });
            // ignore
        }
    }

    /// <summary>
    /// Polls first, then waits, so network files are checked right after start. On cancellation the
    /// wait throws, the catch logs it, and the while condition then ends the loop.
    /// </summary>
    private void NetworkPollLoop(CancellationToken token)
    {
        TimeSpan pollInterval = TimeSpan.FromSeconds(NETWORK_POLL_INTERVAL_SECONDS);

        while(!token.IsCancellationRequested)
        {
            try
            {
                PollNetworkFilesOnce();
            }
            catch(Exception ex)
            {
                _logger.LogError(ex, "[{name}] Error polling network files", new object[] { nameof(NetworkPollLoop) });
                // ignore
            }

            // sleep with cancellation support
            try { Task.Delay(pollInterval, token).Wait(token); }
            catch(Exception ex) { _logger.LogError(ex, "[{name}] Error during delay in network poll loop", new object[] { nameof(NetworkPollLoop) }); }
        }
    }

    private void PollNetworkFilesOnce()
    {
        // iterate over registered network files
        foreach(KeyValuePair<string, NetworkFileState> kv in _networkFiles)
        {
            string path = kv.Key;

            // Lazily removes snapshots for paths that Dispose dropped from the watched set.
            if(!_watchedFiles.ContainsKey(path))
            {
                _networkFiles.TryRemove(path, out _);
                continue;
            }

            NetworkFileState prev = kv.Value;
            // Example: a previous snapshot (exists, t1, 100) against a failed read (exists,
            // MinValue, -1) differs only in time and length, so the branch below reports Changed,
            // not Deleted.
            var current = NetworkFileState.FromCurrent(path);

            // TryUpdate compares against the enumerated value, so a snapshot replaced meanwhile
            // wins and no event is raised here.
            if(!prev.Equals(current) && _networkFiles.TryUpdate(path, current, prev))
            {
                // determine event type
                if(!prev.Exists && current.Exists)
                {
                    Enqueue(new FileEventMessage(FileEventKind.Created, path, null));
                }
                else if(prev.Exists && !current.Exists)
                {
                    Enqueue(new FileEventMessage(FileEventKind.Deleted, path, null));
                }
                else
                {
                    Enqueue(new FileEventMessage(FileEventKind.Changed, path, null));
                }
            }
        }
    }

    /// <summary>
    /// This is the only consumer of the queue, so the dedupe map is local and needs no locking.
    /// Example: Changed on a file at 0 ms is processed, another at 100 ms is dropped, and one at
    /// 300 ms is processed since 300 ≥ 250. Dropped messages do not move the timestamp, so the
    /// window counts from the last processed message.
    /// </summary>
    private void WorkerLoop(CancellationToken token)
    {
        // localized deduper: key -> lastTimeProcessed (DateTime UTC)
        Dictionary<string, DateTime> lastProcessed = new Dictionary<string, DateTime>(StringComparer.OrdinalIgnoreCase);
        TimeSpan dedupeWindow = TimeSpan.FromMilliseconds(WORKERLOOP_DEDUP_WINDOW_MS);
        TimeSpan cleanupOlderThan = TimeSpan.FromMinutes(WORKERLOOP_CLEANUP_MINUTES);

        int cleanupEveryN = WORKERLOOP_CLEANUP_EVERY_N_MESSAGES; // clean up after this many messages
        int msgCounter = 0;

        // Cancellation makes this throw OperationCanceledException, ending the task.
        // CompleteAdding alone would end the enumeration once the queue is empty.
        foreach(FileEventMessage item in _queue.GetConsumingEnumerable(token))
        {
            token.ThrowIfCancellationRequested();

            DateTime now = DateTime.UtcNow;
            // Counts every dequeued message, duplicates included, so cleanup runs on the 500th,
            // the 1000th and so on.
            msgCounter++;

            // opportunistic cleanup every N messages to avoid unbounded growth
            if(msgCounter % cleanupEveryN == 0)
            {
                DateTime cutoff = now - cleanupOlderThan;
                List<string> toRemove = null;

                foreach(KeyValuePair<string, DateTime> kv in lastProcessed)
                {
                    if(kv.Value < cutoff)
                    {
                        if(toRemove == null)
                        {
                            toRemove = new List<string>();
                        }
                        toRemove.Add(kv.Key);
                    }
                }

                if(toRemove != null)
                {
                    foreach(var k in toRemove)
                    {
                        lastProcessed.Remove(k);
                    }
                }
            }

            // build deduplication key (kind + fullpath)
            string key = item.Kind.ToString() + "|" + item.FullPath;

            // Kind is part of the key, so a Created followed at once by a Changed on the same path
            // are both processed.
            if(lastProcessed.TryGetValue(key, out DateTime prev))
            {
                if(now - prev < dedupeWindow)
                {
                    // skip duplicate coming too soon
                    continue;
                }
            }

            // update timestamp early to reduce race window
            lastProcessed[key] = now;

            try
            {
                // Runs before every message that passes dedupe, Registered ones included, so a
                // vanished local application leaves _watchedApplications by the next event.
                CleanupWatchedApplications();
                _logger.LogInfo((ProcessMessage(item)) ? "[{name}] Processed file event: {kind} {path}" : "[{name}] Ignored file event: {kind} {path}",
                    new object[] { nameof(WorkerLoop), item.Kind, item.FullPath });
            }
            catch(Exception ex)
            {
                _logger.LogError(ex, "[{name}] Unexpected error occurred processing file event.", new object[] { nameof(WorkerLoop) });
                // swallow exceptions to keep worker robust
            }
        }
    }

    /// <summary>
    /// Removes entries from _watchedApplications only. Their watched files and directory watchers
    /// stay, so later events on such a view configuration file are rejected by the registration
    /// check in ProcessApplicationFileChange.
    /// </summary>
    private void CleanupWatchedApplications()
    {
        List<string> deleted = new();
        foreach(var appFile in _watchedApplications.Keys)
        {
            // only flag for removal when it's a local/existing path that is now missing
            if(!File.Exists(appFile) && !Shared.PathUtils.IsNetworkPath(appFile))
            {
                deleted.Add(appFile);
            }
        }

        // prune removed registrations
        foreach(var d in deleted)
        {
            _logger.LogWarning("[{name}] Local Application file '{applicationFile}' was deleted, removing from watch list.", new object[] { nameof(CleanupWatchedApplications), d });
            _watchedApplications.TryRemove(d, out _);
        }
    }

    /// <summary>
    /// Accepts any event kind on the rules file, including Deleted and Renamed, and schedules one
    /// cleanup per registered application whose file still exists. It returns true once the path
    /// matches even if nothing was scheduled, which stops ProcessMessage from trying the view
    /// configuration handler.
    /// </summary>
    private bool ProcessRulesFileChange(FileEventMessage msg)
    {
        string rulesFile = _sharedConfig.Value.System?.RulesFile;

        if(string.IsNullOrEmpty(msg.FullPath) ||
            string.IsNullOrEmpty(rulesFile) ||
            !string.Equals(msg.FullPath, rulesFile, StringComparison.OrdinalIgnoreCase))
        {
            return false;
        }

        // iterate over snapshot keys for safety
        foreach(var appFile in _watchedApplications.Keys)
        {
            if(!File.Exists(appFile))
            {
                _logger.LogWarning("[{name}] Application file '{applicationFile}' does not exist, skipping cleanup task scheduling.", new object[] { nameof(ProcessRulesFileChange), appFile });
                continue;
            }

            CleanupInvalidAlarmTriggersTask.Schedule(new()
            {
                ApplicationFilePath = appFile,
                Source = Shared.SecurityUtils.GetQualifiedUserName()
            });
        }

        return true;
    }

    private bool ProcessApplicationFileChange(FileEventMessage msg)
    {
        if(string.IsNullOrWhiteSpace(msg.FullPath))
        {
            return false;
        }

        // Make sure the file is a view configuration file
        if(!msg.FullPath.IsViewConfigurationFile())
        {
            return false;
        }

        // Make sure the event is a changed event
        if(msg.Kind != FileEventKind.Changed)
        {
            return false;
        }

        // Get the application template file path from the view configuration file path
        string appFile = msg.FullPath.ToApplicationTemplateFilePath();

        // Make sure the application template file is registered in the watched applications
        if(!_watchedApplications.ContainsKey(appFile))
        {
            return false;
        }

        // Make sure the application template file exists
        if(!File.Exists(appFile))
        {
            _logger.LogWarning("[{name}] Application file '{applicationFile}' does not exist, skipping cleanup task scheduling.", new object[] { nameof(ProcessApplicationFileChange), appFile });
            return false;
        }

        // Schedule the cleanup task for the view configuration file change
        CleanupInvalidAlarmTriggersTask.Schedule(new()
        {
            ApplicationFilePath = appFile,
            Source = Shared.SecurityUtils.GetQualifiedUserName()
        });

        return true;
    }

    // Event processing:
    private bool ProcessMessage(FileEventMessage msg)
    {
        // Registration events need no processing
        if(msg.Kind == FileEventKind.Registered)
        {
            return false;
        }

        // The rules file is checked first, so a path matching it is never also handled as a view
        // configuration file.
        if(ProcessRulesFileChange(msg))
        {
            return true;
        }

        if(ProcessApplicationFileChange(msg))
        {
            return true;
        }
        return false;
    }

    /// <summary>
    /// Both hooks call Dispose, whose _disposed check turns any second call into a no-op.
    /// </summary>
    private void OnProcessExit(object sender, EventArgs e)
    {
        Dispose();
    }

    private void OnDomainUnload(object sender, EventArgs e)
    {
        Dispose();
    }

    /// <summary>
    /// Order matters. Marking disposed stops new registrations and enqueues, and cancelling plus
    /// CompleteAdding stop both loops. Watchers are detached so they raise nothing new, and each
    /// task gets up to two seconds before the queue and token source it uses are disposed. The
    /// service cannot restart, since Start and RegisterApplication throw once _disposed is set.
    /// </summary>
    public void Dispose()
    {
        lock(_lifecycleLock)
        {
            if(_disposed)
            {
                return;
            }

            _disposed = true;

            AppDomain.CurrentDomain.ProcessExit -= OnProcessExit;
            AppDomain.CurrentDomain.DomainUnload -= OnDomainUnload;

            // cancel background work
            try
            {
                _cts?.Cancel();
            }
            catch(Exception ex)
            {
                _logger.LogError(ex, "[{name}] Error cancelling CTS", new object[] { nameof(Dispose) });
                // ignore
            }

            // signal no more adds
            try
            {
                _queue?.CompleteAdding();
            }
            catch(Exception ex)
            {
                _logger.LogError(ex, "[{name}] Error completing adding to queue", new object[] { nameof(Dispose) });
                // ignore
            }

            // stop watchers
            foreach(KeyValuePair<string, FileSystemWatcher> kv in _dirWatchers.ToArray())
            {
                try
                {
                    var fsw = kv.Value;
                    fsw.EnableRaisingEvents = false;
                    fsw.Created -= OnFsEvent;
                    fsw.Changed -= OnFsEvent;
                    fsw.Deleted -= OnFsEvent;
                    fsw.Renamed -= OnRenamed;
                    fsw.Error -= OnWatcherError;
                    fsw.Dispose();
                }
                catch(Exception ex)
                {
                    _logger.LogError(ex, "[{name}] Error disposing FileSystemWatcher", new object[] { nameof(Dispose) });
                    // ignore
                }
            }
            _dirWatchers.Clear();

            // wait for tasks to finish (best-effort)
            try { _worker?.Wait(TimeSpan.FromSeconds(2)); } catch(Exception ex) { _logger.LogError(ex, "[{name}] Error waiting for worker", new object[] { nameof(Dispose) }); }
            try { _networkPoller?.Wait(TimeSpan.FromSeconds(2)); } catch(Exception ex) { _logger.LogError(ex, "[{name}] Error waiting for network poller", new object[] { nameof(Dispose) }); }

            // dispose resources
            try { _queue?.Dispose(); } catch(Exception ex) { _logger.LogError(ex, "[{name}] Error disposing queue", new object[] { nameof(Dispose) }); }
            try { _cts?.Dispose(); } catch(Exception ex) { _logger.LogError(ex, "[{name}] Error disposing CTS", new object[] { nameof(Dispose) }); }

            _worker = null;
            _queue = null;
            _cts = null;

            // Clearing _watchedFiles also makes a poll pass still in progress discard its
            // snapshots through the membership check in PollNetworkFilesOnce.
            _networkFiles.Clear();
            _watchedFiles.Clear();
            _watchedApplications.Clear();
        }
    }

    /// <summary>
    /// Registered marks a file's initial registration and is never acted on; the other kinds mirror
    /// file system changes seen by a watcher or by polling.
    /// </summary>
    private enum FileEventKind
    {
        Registered,
        Created,
        Changed,
        Deleted,
        Renamed
    }

    // Minimal, immutable state for network polling comparisons
    private sealed class NetworkFileState : IEquatable<NetworkFileState>
    {
        public bool Exists { get; }
        public DateTime LastWriteTimeUtc { get; }
        public long Length { get; }

        private NetworkFileState(bool exists, DateTime lastWriteTimeUtc, long length)
        {
            Exists = exists;
            LastWriteTimeUtc = lastWriteTimeUtc;
            Length = length;
        }

        /// <summary>
        /// A missing file gives (false, MinValue, 0); any exception gives (true, MinValue, -1), so
        /// an unreachable share does not look like a deletion.
        /// </summary>
        public static NetworkFileState FromCurrent(string path)
        {
            try
            {
                if(!File.Exists(path))
                {
                    return new NetworkFileState(false, DateTime.MinValue, 0);
                }
                var fi = new FileInfo(path);
                return new NetworkFileState(true, fi.LastWriteTimeUtc, fi.Length);
            }
            catch
            {
                return new NetworkFileState(true, DateTime.MinValue, -1);
            }
        }

        /// <summary>
        /// ConcurrentDictionary.TryUpdate compares values with the default equality comparer, which
        /// calls this method, so snapshots match by their three fields rather than by reference.
        /// </summary>
        public bool Equals(NetworkFileState other)
        {
            if(other == null)
            {
                return false;
            }
            return Exists == other.Exists && LastWriteTimeUtc == other.LastWriteTimeUtc && Length == other.Length;
        }
        public override bool Equals(object obj) => Equals(obj as NetworkFileState);
        public override int GetHashCode() => HashCode.Combine(Exists, LastWriteTimeUtc, Length);
    }

    /// <summary>
    /// Immutable queue item; OldFullPath is set only on Renamed messages.
    /// </summary>
    private sealed class FileEventMessage
    {
        public FileEventKind Kind { get; }
        public string FullPath { get; }
        public string OldFullPath { get; }
        public FileEventMessage(FileEventKind kind, string fullPath, string oldFullPath)
        {
            Kind = kind;
            FullPath = fullPath;
            OldFullPath = oldFullPath;
        }
    }
}
