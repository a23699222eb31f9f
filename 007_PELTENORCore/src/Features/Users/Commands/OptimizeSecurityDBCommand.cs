/*
 * Compacts the SQLite database named by the shared QWDb connection string while holding an
 * exclusive file lock. The live file is backed up, and the backup is copied to a temp file, then
 * zipped and removed. The temp copy is cleaned of test settings and vacuumed before being copied
 * over the live file. Each step's OperationResult is checked, and the first failure is logged and
 * returned. Unexpected exceptions are caught at the outer level and returned as a failure.
 */
using System;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;

using Dapper;

using Microsoft.Data.Sqlite;

using PELTENOR.Core.Configuration.Options;
using PELTENOR.Core.Data;
using PELTENOR.Data;
using PELTENOR.Logging;
using PELTENOR.Shared;

namespace PELTENOR.Core.Features.Users.Commands
{
    /// <summary>
    /// Optimizes the PELTENOR security database using VACUUM.
    /// </summary>
    public sealed class OptimizeSecurityDBCommand
    {
        private static readonly QWLogger _timingLogger = new(typeof(OptimizeSecurityDBCommand));
        private static readonly QWLogger _logger = new(typeof(OptimizeSecurityDBCommand));

        /// <summary>
        /// Backs up the database, cleans and vacuums a temporary copy, then copies that copy over
        /// the live file. The exclusive lock is held from the backup until the final copy is done,
        /// so no other user of the lock writes to the live file while the temporary copy is
        /// worked on.
        /// </summary>
        public OperationResult Execute()
        {
            return new ExecutionTimer(_timingLogger, nameof(Execute)).Using(timer =>
            {
                try
                {
                    // The DataSource of the parsed connection string is the database file path
                    // used by the backup, the lock path and the final copy.
                    var qwdbConnectionString = SharedConfigOptions.Create().Connections.QWDb;
                    var sqliteCSB = new SqliteConnectionStringBuilder(qwdbConnectionString);

                    var dbFilename = sqliteCSB.DataSource;
                    var dbBackupFilename = FileUtils.GetArchivePath(dbFilename, "Optimize");

                    // The lock file is taken here and held until the copy back, so other users of
                    // the lock see the live file only before the backup or after the replacement.
                    // The using releases it on every early return or exception.
                    using var backupLock = PELTENOR.Core.Data.DbExclusiveFileLock.Acquire(
                        SqliteQWDbContextInitializer.GetDatabaseLockFilePath(sqliteCSB, null),
                        TimeSpan.FromMinutes(5),
                        TimeSpan.FromSeconds(1));
                    // If the backup fails, nothing has been changed yet, and the using releases
                    // the lock on return.
                    OperationResult result = PELTENOR.Core.Infrastructure.Data.SQLiteWriter.BackupDatabase(dbFilename, dbBackupFilename);
                    if(!result.Success)
                    {
                        _logger.LogError(
                            "[{name}] Failed to backup the database before optimizing. Aborting optimize. Error: {message}",
                            nameof(Execute),
                            result.Message
                            );
                        return result;
                    }

                    // The two callbacks log each failed attempt while FileOperations retries
                    // copies and deletes.
                    var fileOps = new FileOperations(
                        onLaterFailedAttempt: (exception, timeSpan, retryCount) =>
                        {
                            _logger.LogError(exception,
                                "[{name}] Network file operation failed on attempt {retryCount} after {timeSpan}. Error: {message}",
                                nameof(Execute),
                                retryCount,
                                timeSpan,
                                exception.Message
                                );
                        },
                        onLaterFailedRetryAttempt: (exception, retryCount) =>
                        {
                            _logger.LogError(exception,
                                "[{name}] File operation failed on attempt {retryCount}. Error: {message}",
                                nameof(Execute),
                                retryCount,
                                exception.Message
                                );
                        }
                    );

                    var tempDBFilename = FileUtils.GetTempFilePath(".QWSDB");
                    // The temp copy is made from the backup, not the live file, so the work below
                    // starts from the snapshot taken under the lock.
                    fileOps.CopyFileWithRetry(dbBackupFilename, tempDBFilename);

                    // Archiving is best effort: a failure is only logged and the optimize goes on.
                    // If zipping fails the delete is skipped, so the uncompressed backup stays on
                    // disk.
                    try
                    {
                        FileUtils.CreateZipFromFile(dbBackupFilename, Path.ChangeExtension(dbBackupFilename, ".QWZ"));
                        fileOps.DeleteFileWithRetry(dbBackupFilename);
                    }
                    catch (Exception ex)
                    {
                        _logger.LogError(ex,
                            "[{name}] Failed to create zip archive of the database backup. Error: {message}",
                            nameof(Execute),
                            ex.Message
                        );
                    }

                    // delete test settings from the temp db

                    result = PELTENOR.Core.Infrastructure.Data.SQLiteWriter.ExecuteWriteWithRetry(
                        tempDBFilename,
                        (connection, transaction, timeout) =>
                        {
                            var rowsAffected = 0;
                            // Removes settings whose names begin with Test followed by a dot.
                            // SQLite's LIKE matches that prefix without regard to ASCII letter
                            // case.
                            rowsAffected += connection.Execute(@"DELETE FROM Settings WHERE Name LIKE 'Test.%'", transaction: transaction, commandTimeout: timeout);
                            return rowsAffected;
                        },
                        8);

                    // A NoRowsAffected failure is accepted, so a database with no test settings
                    // still gets vacuumed.
                    if(!result.Success && !result.FailureCode.Equals("NoRowsAffected", StringComparison.OrdinalIgnoreCase))
                    {
                        _logger.LogError(
                            "[{name}] Error occurred cleaning security database data. '{message}'",
                            nameof(Execute),
                            result.Message
                            );
                        return result;
                    }

                    // VACUUM rebuilds the temp database file, dropping the free pages left by
                    // deletes.
                    result = PELTENOR.Core.Infrastructure.Data.SQLiteWriter.Vacuum(tempDBFilename);
                    if(!result.Success)
                    {
                        _logger.LogError(
                            "[{name}] Error occurred vacuuming security database. '{message}'",
                            nameof(Execute),
                            result.Message
                            );
                        return result;
                    }

                    // The finally releases the lock as soon as the copy back ends, whether the
                    // copy succeeded or threw.
                    try
                    {
                        fileOps.CopyFileWithRetry(tempDBFilename, dbFilename);
                    }
                    finally
                    {
                        backupLock?.Dispose();
                    }

                    // The temp file is deleted only after the lock is released, and only when
                    // every earlier step succeeded.
                    fileOps.DeleteFileWithRetry(tempDBFilename);

                    return OperationResult.Ok("");
                }
                catch (Exception ex)
                {
                    _logger.LogError(ex,
                        "[{name}] Unexpected error occurred during security database optimization: '{message}'",
                        nameof(Execute),
                        ex.Message
                        );

                    // Exceptions from reading configuration, taking the lock, copying or deleting
                    // end here, and the using still releases the lock.
                    return OperationResult.Fail("Unexpected error occurred during security database optimization: " + ex.Message);
                }
            });
        }
    }
}
