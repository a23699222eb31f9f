/*
 * Watches alarm activity for one view by polling a database file on the base class's worker
 * thread. Each poll reads the file's last-write time, and on the first observation or when that
 * time differs from the latched one it queries the latest alarm trigger action time from a
 * companion file beside it. Two baselines are kept: the file timestamp and the alarm cursor. Only
 * an alarm time later than the cursor latches a change for ConsumeChanged. File I/O runs outside
 * the watcher lock, and each result is applied under the lock only if the configured file name is
 * still the one that was read.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;

using QW.Logging;

namespace PELTENOR.Interop.FileWatcher
{
    [ComVisible(true)]
    [Guid("CB006D77-C1AD-48DF-BF23-3FEC84D97CAB")]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class QWAlarmDatabaseWatcher : BackgroundWatcherBase, IQWAlarmDatabaseWatcher
    {
        private static readonly QWLogger _logger = new(typeof(QWAlarmDatabaseWatcher));

        private string _databaseFileName = string.Empty;
        private string _viewName = string.Empty;
        /// <summary>
        /// File baseline flag: true once _lastWriteTimeUtc holds a real observation.
        /// MarkUnavailable clears it, so the next readable poll re-latches the timestamp and
        /// queries again.
        /// </summary>
        private bool _hasFileBaseline;
        private DateTime _lastWriteTimeUtc;
        /// <summary>
        /// Alarm cursor flag: true once _lastAlarmActionUtc holds the latest alarm time seen, or
        /// DateTime.MinValue if the view had no alarms when the baseline was taken. Only
        /// ResetBaseline clears it, so it survives unavailability.
        /// </summary>
        private bool _hasAlarmBaseline;
        private DateTime _lastAlarmActionUtc;

        /// <summary>
        /// Gets or sets the view name whose alarm actions should be watched.
        /// </summary>
        public string ViewName
        {
            get => Synchronized(() => _viewName);
            set
            {
                // A null from a COM caller is stored as an empty string, which CanCheck then
                // treats as nothing to poll.
                var newValue = value ?? string.Empty;

                if (Synchronized(() =>
                {
                    // The comparison ignores case, so a name that differs only in case keeps the
                    // baselines, the latch and the worker's timing untouched.
                    if (string.Equals(_viewName, newValue, StringComparison.OrdinalIgnoreCase))
                    {
                        return false;
                    }

                    _viewName = newValue;
                    // A new view makes the old alarm cursor meaningless, so both baselines and any
                    // pending change are dropped. The next poll then re-baselines without
                    // reporting a change.
                    ResetBaseline();
                    ResetChanged();
                    return true;
                }))
                {
                    // Wake runs after the lock is released, so the worker polls the new target now
                    // instead of waiting out the current interval.
                    Wake();
                }
            }
        }

        /// <summary>
        /// Gets or sets the database file to watch.
        /// </summary>
        public string DatabaseFileName
        {
            get => Synchronized(() => _databaseFileName);
            set
            {
                var newValue = value ?? string.Empty;

                if (Synchronized(() =>
                {
                    if (string.Equals(_databaseFileName, newValue, StringComparison.OrdinalIgnoreCase))
                    {
                        return false;
                    }

                    _databaseFileName = newValue;
                    // A new database file gets the same treatment as a new view: the next poll
                    // starts fresh from its timestamp and its latest alarm time.
                    ResetBaseline();
                    ResetChanged();
                    return true;
                }))
                {
                    Wake();
                }
            }
        }

        protected override void ValidateConfiguration()
        {
            // Only the file name is required. An empty view name still passes and is handed to the
            // query unchanged.
            if (string.IsNullOrWhiteSpace(_databaseFileName))
            {
                throw new InvalidOperationException("DatabaseFileName must be specified.");
            }
        }

        protected override bool CanCheck()
        {
            // The worker loop calls this under the lock on every pass. The setter can blank the
            // name after StartWatcher validated it; in that case the worker skips polls instead of
            // failing.
            return !string.IsNullOrWhiteSpace(_databaseFileName);
        }

        protected override void Check()
        {
            // The name is snapshotted under the lock, and the file and query work below uses this
            // copy, so the lock is not held during I/O.
            var databaseFileName = Synchronized(() => _databaseFileName);

            DateTime currentWriteTimeUtc;

            try
            {
                var fileInfo = new FileInfo(databaseFileName);
                // Refresh makes Exists and LastWriteTimeUtc describe the file as it is now.
                fileInfo.Refresh();

                if (!fileInfo.Exists)
                {
                    MarkUnavailable(databaseFileName);
                    return;
                }

                currentWriteTimeUtc = fileInfo.LastWriteTimeUtc;
            }
            catch (IOException)
            {
                // PathTooLongException derives from IOException, so over-long names land here too.
                MarkUnavailable(databaseFileName);
                return;
            }
            catch (UnauthorizedAccessException)
            {
                MarkUnavailable(databaseFileName);
                return;
            }
            catch (NotSupportedException)
            {
                // Invalid configured file name. CanCheck normally prevents
                // empty values, but defensive handling belongs in Check.
                MarkUnavailable(databaseFileName);
                return;
            }

            var shouldQueryDatabase = false;

            Synchronized(() =>
            {
                // The name may have changed while the file was read. Results for an old name are
                // dropped so they cannot seed the new target's baselines.
                if (!IsCurrentDatabase(databaseFileName))
                {
                    return;
                }

                if (!_hasFileBaseline)
                {
                    // First file observation latches the file timestamp.
                    _lastWriteTimeUtc = currentWriteTimeUtc;
                    _hasFileBaseline = true;
                    // On the first observation the query always runs: it sets up the alarm
                    // baseline when none exists, else compares with the kept alarm time.
                    shouldQueryDatabase = true;
                    return;
                }

                // Any difference, earlier or later, triggers a query. The timestamp only gates the
                // query and never reports a change by itself.
                if (currentWriteTimeUtc != _lastWriteTimeUtc)
                {
                    _lastWriteTimeUtc = currentWriteTimeUtc;
                    shouldQueryDatabase = true;
                }
            });

            if (!shouldQueryDatabase)
            {
                return;
            }

            // The query runs outside the lock. Exceptions other than the two caught inside it
            // reach the base worker loop, which resets both baselines and clears the latch.
            CheckForNewAlarmsActivity(databaseFileName);
        }

        private void CheckForNewAlarmsActivity(string databaseFileName)
        {

            DateTime? currentAlarmActionUtc;
            var viewName = Synchronized(() => _viewName);

            try
            {
                // A null result means no alarm time was found; it is handled below as an empty
                // view.
                currentAlarmActionUtc = GetLatestAlarmTriggerActionDateTimeUtc(databaseFileName, viewName);
            }
            catch (IOException)
            {
                // Retry on the next poll.
                MarkUnavailable(databaseFileName);
                return;
            }
            catch (UnauthorizedAccessException)
            {
                // Retry on the next poll.
                MarkUnavailable(databaseFileName);
                return;
            }

            Synchronized(() =>
            {
                if (!IsCurrentDatabase(databaseFileName))
                {
                    return;
                }

                // Example: with no cursor and no alarms, the cursor becomes DateTime.MinValue, so
                // the first alarm written later at any time is newer and is reported. With a
                // cursor already set, a null result leaves it unchanged.
                if (!currentAlarmActionUtc.HasValue)
                {
                    if (!_hasAlarmBaseline)
                    {
                        // Empty database baseline.
                        _lastAlarmActionUtc = DateTime.MinValue;
                        _hasAlarmBaseline = true;
                    }
                    return;
                }

                var currentAlarmActionValue = currentAlarmActionUtc.Value;

                // A first real time only seeds the cursor. For example, a latest time of 10:00
                // becomes the cursor and no change is reported.
                if (!_hasAlarmBaseline)
                {
                    _lastAlarmActionUtc = currentAlarmActionValue;
                    _hasAlarmBaseline = true;
                    return;
                }

                // Example: with cursor 10:00, a latest time of 10:05 moves the cursor and latches
                // a change, and 10:00 again does nothing. A latest time of 09:50 moves the cursor
                // down silently, so a later alarm at 09:55 would then be reported.
                if (currentAlarmActionValue > _lastAlarmActionUtc)
                {
                    _lastAlarmActionUtc = currentAlarmActionValue;
                    NotifyChanged();
                }
                else if (currentAlarmActionValue < _lastAlarmActionUtc)
                {
                    // Only adapt downward without notifying.
                    _lastAlarmActionUtc = currentAlarmActionValue;
                }
            });
        }

        private void MarkUnavailable(string databaseFileName)
        {
            // Logged on every failing poll, so a file that stays unreadable logs one warning per
            // interval.
            _logger.LogWarning("[{name}] Alarms database is unavailable or inaccessible: {fileName}", nameof(MarkUnavailable), databaseFileName);
            Synchronized(() =>
            {
                // Only the file baseline is cleared. The next readable poll re-latches the
                // timestamp, re-queries and compares with the kept cursor, so an alarm written
                // during the outage is still reported.
                if (!IsCurrentDatabase(databaseFileName))
                {
                    return;
                }

                // Locked/replaced database files should not reset the alarm cursor.
                _hasFileBaseline = false;
            });
        }

        protected override void ResetBaseline()
        {
            // Runs under the watcher lock, called from the base start and stop paths, both setters
            // and the base worker's exception handler. With both flags cleared, the next poll
            // behaves as a first observation: it latches the timestamp, queries, and seeds the
            // cursor without reporting.
            _hasAlarmBaseline = false;
            _lastAlarmActionUtc = DateTime.MinValue;
            _hasFileBaseline = false;
            _lastWriteTimeUtc = DateTime.MinValue;
        }

        private static DateTime? GetLatestAlarmTriggerActionDateTimeUtc(
            string databaseFileName,
            string viewName)
        {

            // Example: a database file ending in .ab6 is read through .QWT6, while any other
            // extension, or none, is read through .QWT.
            string extension = Path.GetExtension(databaseFileName).EndsWith("6", StringComparison.OrdinalIgnoreCase) ? "6" : "";

            // Path.ChangeExtension replaces only the last extension, so the companion file keeps
            // the database's directory and base name.
            var databaseFilePath = Path.ChangeExtension(databaseFileName, ".QWT" + extension);
            var query = new PELTENOR.Core.Features.Alarms.Queries.GetCurrentAlarmsQuery(databaseFilePath);
            return query.GetLatestAlarmTriggerActionDateTimeUtc(viewName);
        }

        private bool IsCurrentDatabase(string databaseFileName)
        {
            // Compared under the lock against the live field. Callers pass the snapshot taken
            // before their I/O began.
            return string.Equals(_databaseFileName, databaseFileName, StringComparison.OrdinalIgnoreCase);
        }
    }
}
