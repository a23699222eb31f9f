/*
 * Reports a change when one file's last-write time moves later than the latched one, polling on
 * the base class's worker thread. The first readable observation only sets the baseline. A missing
 * or unreadable file clears the baseline, so the next readable poll re-baselines instead of
 * comparing. The file name is read under the lock, the file is examined without it, and the result
 * is applied under the lock only if the name is unchanged.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;

using QW.Logging;

namespace PELTENOR.Interop.FileWatcher
{
    [ComVisible(true)]
    [Guid("E34312E4-09A3-4F4A-90C7-8628ECD12CF8")]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class QWFileWatcher : BackgroundWatcherBase, IQWFileWatcher
    {
        private static readonly QWLogger _logger = new(typeof(QWFileWatcher));

        private string _fileName = string.Empty;
        private bool _hasBaseline;
        private DateTime _lastWriteTimeUtc;

        /// <summary>
        /// Gets or sets the absolute file name to watch.
        /// </summary>
        public string FileName
        {
            get => Synchronized(() => _fileName);
            set
            {
                // Null becomes empty. A name that differs only in case counts as unchanged and
                // keeps the baseline and any latched change.
                var newValue = value ?? string.Empty;

                if (Synchronized(() =>
                {
                    if (string.Equals(_fileName, newValue, StringComparison.OrdinalIgnoreCase))
                    {
                        return false;
                    }

                    _fileName = newValue;
                    // A new name drops the baseline and any pending change, and Wake then lets the
                    // worker observe the new file at once.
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
            if (string.IsNullOrWhiteSpace(_fileName))
            {
                throw new InvalidOperationException("FileName must be specified.");
            }
        }

        protected override bool CanCheck()
        {
            // Checked under the lock on each poll. A blank name makes the worker skip polling
            // silently, while StartWatcher and ResumeWatcher reject it through
            // ValidateConfiguration.
            return !string.IsNullOrWhiteSpace(_fileName);
        }

        protected override void Check()
        {
            var fileName = Synchronized(() => _fileName);

            DateTime currentWriteTimeUtc;

            try
            {
                var fileInfo = new FileInfo(fileName);
                fileInfo.Refresh();

                if (!fileInfo.Exists)
                {
                    // Deleted or unavailable files must not
                    // look like a change with DateTime.MinValue.
                    MarkUnavailable(fileName);
                    return;
                }

                currentWriteTimeUtc = fileInfo.LastWriteTimeUtc;
            }
            catch (IOException)
            {
                MarkUnavailable(fileName);
                return;
            }
            catch (UnauthorizedAccessException)
            {
                MarkUnavailable(fileName);
                return;
            }
            catch (NotSupportedException)
            {
                // Invalid configured file name. CanCheck normally prevents
                // empty values, but defensive handling belongs in Check.
                MarkUnavailable(fileName);
                return;
            }

            Synchronized(() =>
            {
                // The observation is discarded if FileName changed during the file access, so an
                // old file's time cannot become the new file's baseline.
                if (!IsCurrentFile(fileName))
                {
                    return;
                }

                if (!_hasBaseline)
                {
                    // First available observation latches the initial
                    // LastWriteTimeUtc but does not emit a change.
                    _lastWriteTimeUtc = currentWriteTimeUtc;
                    _hasBaseline = true;
                    return;
                }

                // Only a later time counts. Example: with baseline 10:00, a read of 10:05 latches
                // a change and moves the baseline to 10:05, while a read of 09:58 leaves both the
                // baseline and the latch as they are.
                if (currentWriteTimeUtc > _lastWriteTimeUtc)
                {
                    _lastWriteTimeUtc = currentWriteTimeUtc;
                    NotifyChanged();
                }
            });
        }

        protected override void ResetBaseline()
        {
            _hasBaseline = false;
            _lastWriteTimeUtc = DateTime.MinValue;
        }

        private void MarkUnavailable(string fileName)
        {
            _logger.LogWarning("[{name}] File is unavailable or inaccessible: {fileName}", nameof(MarkUnavailable), fileName);
            Synchronized(() =>
            {
                if (!IsCurrentFile(fileName))
                {
                    return;
                }

                // Unlike the alarm watcher, this clears the whole baseline. A file that is deleted
                // and recreated is therefore re-baselined on its first readable poll and not
                // reported as changed.
                ResetBaseline();
            });
        }

        private bool IsCurrentFile(string fileName)
        {
            return string.Equals(_fileName, fileName, StringComparison.OrdinalIgnoreCase);
        }
    }
}
