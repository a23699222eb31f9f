/*
 * Serializes database writers across processes by holding an operating-system exclusive handle on
 * a lock file. AcquireWhenSingleWriterEnforced asks the database type's initializer whether
 * single-writer mode applies. If it does, it resolves the lock file path and hands it to Acquire,
 * which polls until the file opens with no sharing or the timeout elapses. The returned object
 * owns the open stream, and the lock lasts exactly as long as that stream stays open. Owner and
 * release lines written into the file are informational, and failing to write them never affects
 * the lock.
 */
using PELTENOR.Data;
using PELTENOR.Logging;
using PELTENOR.Shared;
using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Threading;

namespace PELTENOR.Core.Data
{
    public sealed class DbExclusiveFileLock : IDisposable
    {
        /// <summary>
        /// Null for the no-op instance; otherwise the open stream whose FileShare.None handle is
        /// the lock itself, so it must stay open until Dispose.
        /// </summary>
        private readonly FileStream? _stream;
        private bool _disposed;

        private DbExclusiveFileLock(FileStream stream)
        {
            _stream = stream;
        }
        /// <summary>
        /// No-op instance returned when single-writer mode is off, so callers can wrap every path
        /// in a using block; its Dispose does nothing because _stream is null.
        /// </summary>
        private DbExclusiveFileLock() { }

        private static readonly QWLogger _logger = new QWLogger(typeof(DbExclusiveFileLock));

        public static DbExclusiveFileLock AcquireWhenSingleWriterEnforced(QWBaseDBContext qwDbContext, TimeSpan timeout, TimeSpan retryDelay)
        {
            var dbContextInitializer = QWDbContextFactory.GetInitializer(qwDbContext.DatabaseType);
            bool shouldEnforcedSingleWriter = dbContextInitializer.ShouldEnforceSingleWriter(qwDbContext);
            if (!shouldEnforcedSingleWriter)
            {
                return new DbExclusiveFileLock();
            }

            var migLockPath = dbContextInitializer.GetDatabaseLockFilePath(qwDbContext, null);
            return Acquire(migLockPath, timeout, retryDelay);
        }

        public static DbExclusiveFileLock Acquire(string lockFilePath, TimeSpan timeout, TimeSpan retryDelay)
        {
            if (string.IsNullOrWhiteSpace(lockFilePath))
            {
                throw new ArgumentException("Lock file path is required.", nameof(lockFilePath));
            }

            _logger.LogDebug("[{name}], Attempting to acquire migration lock. LockFilePath: '{lockFilePath}', Timeout: {timeout}, RetryDelay: {retryDelay}", nameof(Acquire), lockFilePath, timeout, retryDelay);

            // A zero or negative delay is replaced with 200 ms, which paces the retries and keeps
            // Thread.Sleep below from receiving a negative value.
            if (retryDelay <= TimeSpan.Zero)
            {
                retryDelay = TimeSpan.FromMilliseconds(200);
            }

            var sw = Stopwatch.StartNew();
            Exception? lastEx = null;

            // The check comes before the first attempt, so a zero or negative timeout makes no
            // attempt and throws TimeoutException with no inner exception. Example: a 5 s timeout
            // with a 200 ms delay gives roughly 25 attempts.
            while (sw.Elapsed < timeout)
            {
                try
                {
                    var lockDir = PathUtils.GetDirectoryNameSafe(lockFilePath);
                    if (!string.IsNullOrEmpty(lockDir))
                        Directory.CreateDirectory(lockDir);

                    // OpenOrCreate reuses a lock file left behind by an earlier holder, so the
                    // file's mere existence does not block; only a live open handle elsewhere
                    // makes this open fail with IOException.
                    var fs = new FileStream(
                        lockFilePath,
                        FileMode.OpenOrCreate,
                        FileAccess.ReadWrite,
                        FileShare.None,                 // exclusive lock
                        bufferSize: 4096,
                        FileOptions.WriteThrough);

                    WriteOwnerInfo(fs);

                    _logger.LogDebug("[{name}], Migration lock acquired. LockFilePath: '{lockFilePath}'", nameof(Acquire), lockFilePath);
                    return new DbExclusiveFileLock(fs);
                }
                catch (DirectoryNotFoundException ex)
                {
                    lastEx = ex;
                    break;
                }
                catch (IOException ex)
                {
                    // Typical "file is being used by another process" case
                    lastEx = ex;
                }
                catch (UnauthorizedAccessException ex)
                {
                    lastEx = ex;
                    break;
                }

                Thread.Sleep(retryDelay);
            }

            _logger.LogError("[{name}], Timed out waiting for migration lock. LockFilePath: '{lockFilePath}'", nameof(Acquire), lockFilePath);
            throw new TimeoutException($"Timed out waiting for migration lock '{lockFilePath}'.", lastEx);
        }

        private static void WriteOwnerInfo(FileStream fs)
        {
            try
            {
                // OpenOrCreate keeps old content, so the file is truncated before the new owner
                // lines are written.
                fs.SetLength(0);
                fs.Position = 0;

                int pid;

                using (var proc = Process.GetCurrentProcess())
                {
                    pid = proc.Id;
                }

                var content =
                    $"LockedAtUtc={DateTime.UtcNow:o}\r\n" +
                    $"Machine={Environment.MachineName}\r\n" +
                    $"User={Environment.UserDomainName}\\{Environment.UserName}\r\n" +
                    $"Pid={pid}\r\n" +
                    $"ProcessName={Process.GetCurrentProcess().ProcessName}\r\n";

                var bytes = Encoding.UTF8.GetBytes(content);
                fs.Write(bytes, 0, bytes.Length);
                fs.Flush(flushToDisk: true);
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "[{name}], Failed to write migration lock owner info. Lock is still held, but metadata is unavailable. LockFilePath: '{lockFilePath}'", nameof(WriteOwnerInfo), fs.Name);
                // Non-fatal: lock is already held
            }
        }

        private static void WriteReleaseInfo(FileStream fs)
        {
            try
            {
                // Appends after the owner lines so the file records both acquisition and release.
                fs.Position = fs.Length;

                var content =
                    $"ReleasedAtUtc={DateTime.UtcNow:o}\r\n";

                var bytes = Encoding.UTF8.GetBytes(content);
                fs.Write(bytes, 0, bytes.Length);
                fs.Flush(flushToDisk: true);
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "[{name}], Failed to write migration lock release info. Lock is still released, but metadata is unavailable. LockFilePath: '{lockFilePath}'", nameof(WriteReleaseInfo), fs.Name);
                // Non-fatal
            }
        }

        public void Dispose()
        {
            if (_disposed) return;
            _disposed = true;

            if (_stream != null)
            {
                // The release stamp must be written before disposing, while the exclusive handle
                // is still held.
                WriteReleaseInfo(_stream);

                _stream.Dispose(); // releases advisory/OS file lock
            }
        }
    }
}
