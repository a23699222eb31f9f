using System;
using System.Runtime.InteropServices;
using System.Threading;

using QW.Logging;

namespace PELTENOR.Interop.FileWatcher
{
    /// <summary>
    /// Base class for background file and database watchers.
    /// </summary>
    [ComVisible(false)]
    public abstract class BackgroundWatcherBase
    {
        /// <summary>
        /// Shared by every watcher subclass; it logs worker start and stop.
        /// </summary>
        private static readonly QWLogger _logger = new(typeof(BackgroundWatcherBase));

        /// <summary>
        /// Guards every state field and every subclass baseline field. Check runs outside this lock
        /// and must take it through Synchronized.
        /// </summary>
        private readonly object _sync = new();
        /// <summary>
        /// Cuts the poll wait short after a state change, so Start, Stop and Close take effect
        /// without waiting a full interval.
        /// </summary>
        private readonly AutoResetEvent _wakeEvent = new(false);

        private Thread? _workerThread;
        private int _refreshIntervalSeconds = 5;
        private bool _running;
        private bool _paused;
        private bool _shutdown;
        /// <summary>
        /// Latched by NotifyChanged and cleared only by ConsumeChanged, Start, Stop or a reset, so
        /// one change reads true exactly once.
        /// </summary>
        private bool _changed;

        /// <summary>
        /// Checks whether the configured target is available for watching.
        /// Called under the watcher lock before <see cref="Check"/>.
        /// </summary>
        protected abstract bool CanCheck();

        /// <summary>
        /// Performs one watcher poll.
        /// Called without the watcher lock.
        /// </summary>
        protected abstract void Check();

        /// <summary>
        /// Clears the current watcher baseline.
        /// Called under the watcher lock.
        /// </summary>
        protected abstract void ResetBaseline();

        /// <summary>
        /// Gets or sets the watcher polling interval in seconds.
        /// </summary>
        public int RefreshIntervalSeconds
        {
            get
            {
                lock (_sync)
                {
                    return _refreshIntervalSeconds;
                }
            }
            set
            {
                // Checked before taking the lock. Zero or negative values throw even after
                // shutdown.
                if (value < 1)
                {
                    throw new ArgumentOutOfRangeException(nameof(value), "Refresh interval must be at least one second.");
                }

                lock (_sync)
                {
                    if (_shutdown)
                    {
                        return;
                    }

                    _refreshIntervalSeconds = value;
                }

                // Wakes the worker so the new interval is used from the next wait onward rather
                // than after the old one ends.
                Wake();
            }
        }

        /// <summary>
        /// Indicates whether the watcher is running and not paused.
        /// </summary>
        public bool IsRunning
        {
            get
            {
                lock (_sync)
                {
                    return !_shutdown && _running && !_paused;
                }
            }
        }

        /// <summary>
        /// Starts latched change detection from the current watcher target:
        /// clears any existing latched change state, not just pause state.
        /// </summary>
        public void StartWatcher()
        {
            // Started outside the lock. EnsureWorkerStarted takes the lock itself and does nothing
            // after shutdown.
            EnsureWorkerStarted();

            lock (_sync)
            {
                if (_shutdown)
                {
                    return;
                }

                // Throws if the subclass configuration is incomplete. The exception propagates to
                // the COM caller and the running state is left unchanged.
                ValidateConfiguration();
                _running = true;
                _paused = false;
                _changed = false;
                // Dropping the baseline makes the next poll latch the current state without
                // signalling, so changes from before the start are not reported.
                ResetBaseline();
            }

            Wake();
        }

        /// <summary>
        /// Stops the watcher and clears its baseline and latched change state.
        /// </summary>
        public void StopWatcher()
        {
            lock (_sync)
            {
                if (_shutdown)
                {
                    return;
                }

                _running = false;
                _paused = false;
                _changed = false;
                ResetBaseline();
            }

            Wake();
        }

        /// <summary>
        /// Pauses polling while preserving the current baseline.
        /// New changes detected while paused are ignored.
        /// </summary>
        public void PauseWatcher()
        {
            lock (_sync)
            {
                if (_shutdown)
                {
                    return;
                }

                // The baseline is kept, so on resume anything newer than it is reported.
                _paused = true;
            }

            Wake();
        }

        /// <summary>
        /// Resumes polling.
        /// </summary>
        public void ResumeWatcher()
        {
            EnsureWorkerStarted();

            lock (_sync)
            {
                if (_shutdown)
                {
                    return;
                }

                // Unlike StartWatcher, this keeps the baseline and the latched change.
                ValidateConfiguration();
                _running = true;
                _paused = false;
            }

            Wake();
        }

        /// <summary>
        /// Returns true once when an unhandled change has been detected.
        /// </summary>
        public bool ConsumeChanged()
        {
            lock (_sync)
            {
                if (!_changed)
                {
                    return false;
                }

                _changed = false;
                return true;
            }
        }

        /// <summary>
        /// Stops the background worker and wakes it so shutdown is immediate.
        /// </summary>
        public void Close()
        {
            Thread? workerThread;

            lock (_sync)
            {
                if (_shutdown)
                {
                    return;
                }

                // Shutdown is final; after it every public state change returns without effect.
                _shutdown = true;
                _running = false;
                _paused = false;
                workerThread = _workerThread;
            }

            Wake();
            // Waits at most 250 ms. The thread is a background thread, so a slow Check cannot keep
            // the process alive.
            workerThread?.Join(250);
        }

        protected virtual void ValidateConfiguration()
        {
        }

        private void EnsureWorkerStarted()
        {
            lock (_sync)
            {
                if (_shutdown)
                {
                    return;
                }

                // Only one worker per instance. Later starts reuse it.
                if (_workerThread is not null)
                {
                    return;
                }

                _workerThread = new Thread(WorkerLoop)
                {
                    IsBackground = true,
                    Name = GetType().Name,
                };

                _workerThread.Start();
            }
        }

        private void WorkerLoop()
        {
            _logger.LogDebug("[{name}] Starting background worker thread for '{className}'", nameof(WorkerLoop), GetType().Name);
            while (true)
            {
                int refreshIntervalSeconds;
                bool shouldCheck;

                lock (_sync)
                {
                    if (_shutdown)
                    {
                        _logger.LogDebug("[{name}] Shutting down background worker thread for '{className}'", nameof(WorkerLoop), GetType().Name);
                        break;
                    }

                    refreshIntervalSeconds = _refreshIntervalSeconds;
                    // CanCheck is evaluated under the lock, as its contract requires.
                    shouldCheck = _running && !_paused && CanCheck();
                }

                if (shouldCheck)
                {
                    try
                    {
                        // Called without the lock, so slow file or database I/O does not block the
                        // COM caller's thread.
                        Check();
                    }
                    catch (Exception)
                    {
                        // A transient query/file failure should re-baseline the
                        // watcher but must not produce a positive change event.
                        Synchronized(ResetBaseline);
                        ResetChanged();
                    }
                }

                // The interval is read once per pass, so a new value takes effect after the next
                // wake.
                _wakeEvent.WaitOne(TimeSpan.FromSeconds(refreshIntervalSeconds));
            }
        }

        protected void NotifyChanged()
        {
            lock (_sync)
            {
                // Changes found after shutdown are not latched.
                if (!_shutdown)
                {
                    _changed = true;
                }
            }
        }

        protected void ResetChanged()
        {
            lock (_sync)
            {
                _changed = false;
            }
        }

        protected void Wake()
        {
            _wakeEvent.Set();
        }

        /// <summary>
        /// Lets subclasses run code under the same lock as the base state. The lock is re-entrant,
        /// so ResetChanged inside an action is fine.
        /// </summary>
        protected T Synchronized<T>(Func<T> action)
        {
            lock (_sync)
            {
                return action();
            }
        }

        protected void Synchronized(Action action)
        {
            lock (_sync)
            {
                action();
            }
        }
    }
}
