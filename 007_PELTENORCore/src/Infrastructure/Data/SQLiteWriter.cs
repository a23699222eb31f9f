/*
 * Runs SQLite writes and maintenance against a database file given by path, each on its own fresh
 * connection, and reports outcomes as OperationResult values instead of exceptions. ExecuteWrite
 * opens a read-write connection with a delete-mode journal and a 30 s busy timeout, runs a
 * caller-supplied delegate inside one transaction, and treats a zero row count as failure.
 * MapSqliteExceptionErrorCode translates SqliteException codes into failure-code strings, and
 * ExecuteWriteWithRetry reads those codes to decide whether to call ExecuteWrite again after a
 * growing pause. Vacuum compacts the file, and BackupDatabase copies it through the online backup
 * API.
 */
using Microsoft.Data.Sqlite;
using PELTENOR.Logging;
using PELTENOR.Shared;
using System;
using System.Data;
using System.IO;
using Dapper;

namespace PELTENOR.Core.Infrastructure.Data
{
    public static class SQLiteWriter
    {
        /// <summary>
        /// Default total number of ExecuteWrite calls in ExecuteWriteWithRetry, counting the first
        /// call.
        /// </summary>
        private const int MAX_CONNECTION_RETRIES = 8;
        /// <summary>
        /// Primary SQLite result codes for SQLITE_BUSY and SQLITE_LOCKED; only these two map to
        /// failure codes that the retry loop repeats.
        /// </summary>
        private const int SQLITE_ERROR_BUSY = 5;
        private const int SQLITE_ERROR_LOCKED = 6;
        /// <summary>
        /// Used both as the busy_timeout, converted to 30000 ms, and as the value passed into the
        /// work delegate's third parameter.
        /// </summary>
        private const int TIMEOUT_SECONDS = 30;
        private static readonly QWLogger _logger = new QWLogger(typeof(SQLiteWriter));

        /// <summary>
        /// Opens a SQLite connection and transaction, runs the specified operation, commits on success.
        /// Errors are logged and returned as a failed OperationResult.
        /// </summary>
        public static OperationResult ExecuteWrite(string dbPath, Func<IDbConnection, IDbTransaction, int, int> work)
        {
            if (work == null)
            {
                _logger.LogWarning("[{name}] Work action is null.", nameof(ExecuteWrite));
                return OperationResult.Fail("Work action is null.", "BadParameter");
            }
            _logger.LogDebug("[{name}] Database file: {dbPath}", nameof(ExecuteWrite), dbPath);

            // ReadWrite mode does not create a missing file, so checking first returns the
            // distinct DatabaseNotFound code instead of a SQLite open error.
            if (!File.Exists(dbPath))
            {
                _logger.LogWarning("[{name}] Database file does not exist.", nameof(ExecuteWrite));
                return OperationResult.Fail("Database file does not exist.", "DatabaseNotFound");
            }

            int rowsAffected = 0;
            try
            {
                var csb = new SqliteConnectionStringBuilder
                {
                    DataSource = dbPath,
                    Mode = SqliteOpenMode.ReadWrite,
                    Cache = SqliteCacheMode.Shared
                };

                using (var conn = new SqliteConnection(csb.ToString()))
                {
                    conn.Open();
                    // Applied on every connection before the transaction begins; the busy timeout
                    // makes SQLite wait up to 30 s on other writers before raising the busy error
                    // the retry wrapper acts on.
                    conn.Execute("PRAGMA journal_mode=DELETE;");
                    conn.Execute($"PRAGMA busy_timeout={TIMEOUT_SECONDS * 1000};");

                    // If work throws, the transaction is disposed without Commit and its changes
                    // are rolled back; the exception then becomes a failed result in the catch
                    // blocks below.
                    using (var tx = conn.BeginTransaction())
                    {
                        // The delegate returns the row count it considers affected, and that value
                        // decides success after the commit.
                        rowsAffected = work(conn, tx, TIMEOUT_SECONDS);
                        tx.Commit();
                    }
                }
            }
            catch (SqliteException ex)
            {
                _logger.LogError(ex, "[{name}] SQLite error during database ExecuteWrite. ErrorCode: {errorCode}, ExtendedErrorCode: {extendedErrorCode}", nameof(ExecuteWrite), ex.SqliteErrorCode, ex.SqliteExtendedErrorCode);
                var failureCode = MapSqliteExceptionErrorCode(ex);
                return OperationResult.Fail("SQLite error during database ExecuteWrite: " + ex.Message, failureCode);
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "[{name}] Error during database ExecuteWrite.", nameof(ExecuteWrite));
                return OperationResult.Fail("Error during database ExecuteWrite: " + ex.Message, "Unknown");
            }

            // This check runs after Commit, so a zero or negative count is reported as
            // NoRowsAffected even though the transaction was already committed.
            if (rowsAffected < 1)
            {
                _logger.LogWarning("[{name}] Work action reported failure with no rows affected.", nameof(ExecuteWrite));
                return OperationResult.Fail("Work action reported failure with no rows affected.", "NoRowsAffected");
            }

            return OperationResult.Ok($"{rowsAffected} rows affected.");
        }
        /// <summary>
        /// Called in ExecuteWrite function, to map SQLite error codes to FailureCode strings.
        /// </summary>
        /// <param name="ex">SqliteException</param>
        /// <returns>String of FailureCode</returns>
        static string MapSqliteExceptionErrorCode(SqliteException ex)
        {
            var failureCode = "Unknown";
            switch (ex.SqliteErrorCode)
            {
                case SQLITE_ERROR_BUSY:
                    failureCode = "SQLiteBusy";
                    break;
                case SQLITE_ERROR_LOCKED:
                    failureCode = "SQLiteLocked";
                    break;
                default:
                    break;
            }
            return failureCode;
        }
        /// <summary>
        /// Compacts the database file by running "VACUUM". No transaction.
        /// Errors are logged and returned as a failed OperationResult.
        /// </summary>
        public static OperationResult Vacuum(string dbPath)
        {
            _logger.LogDebug("[{name}] Database file: {dbPath}", nameof(Vacuum), dbPath);

            if (!File.Exists(dbPath))
            {
                _logger.LogWarning("[{name}] Database file does not exist.", nameof(Vacuum));
                return OperationResult.Fail("Database file does not exist.", "DatabaseNotFound");
            }

            var connectionString = new SqliteConnectionStringBuilder
            {
                DataSource = dbPath,
                Mode = SqliteOpenMode.ReadWrite,
                Cache = SqliteCacheMode.Shared
            }.ToString();

            try
            {
                using (var conn = new SqliteConnection(connectionString))
                {
                    conn.Open();
                    // VACUUM cannot run inside an open transaction, so it runs directly on the
                    // connection after the same journal and busy-timeout settings used for writes.
                    conn.Execute("PRAGMA journal_mode=DELETE;");
                    conn.Execute("PRAGMA busy_timeout = 30000;");
                    conn.Execute("PRAGMA journal_size_limit = 0;");
                    conn.Execute("VACUUM;");
                    return OperationResult.Ok("Database vacuumed successfully.");
                }
            }
            catch (SqliteException ex)
            {
                _logger.LogError(ex, "[{name}] SQLite error during database vacuum. ErrorCode: {errorCode}, ExtendedErrorCode: {extendedErrorCode}", nameof(Vacuum), ex.SqliteErrorCode, ex.SqliteExtendedErrorCode);
                var failureCode = MapSqliteExceptionErrorCode(ex);
                return OperationResult.Fail("SQLite error during database vacuum: " + ex.Message, failureCode);
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "[{name}] Error during database vacuum.", nameof(Vacuum));
                return OperationResult.Fail("Error during database vacuum: " + ex.Message, "Unknown");
            }
        }
        /// <summary>
        /// Creates a backup copy of the SQLite database at the specified destination path,
        /// reading the source through a read-only connection and using SQLite's Online Backup API.
        /// </summary>
        /// <param name="sourceDbPath">Full path to the source SQLite database file.</param>
        /// <param name="destinationDbPath">Full path to the backup database file to create.</param>
        public static OperationResult BackupDatabase(string sourceDbPath, string destinationDbPath)
        {
            _logger.LogInfo("[{name}] Backing up database from '{source}' to '{destination}'.", nameof(BackupDatabase), sourceDbPath, destinationDbPath);

            if (!File.Exists(sourceDbPath))
            {
                _logger.LogWarning("[{name}] Source database file does not exist.", nameof(BackupDatabase));
                return OperationResult.Fail("Source database file does not exist.", "DatabaseNotFound");
            }

            try
            {
                // The destination folder is created first because ReadWriteCreate can create the
                // database file but not missing directories.
                Directory.CreateDirectory(PathUtils.GetDirectoryNameSafe(destinationDbPath));

                // The source opens ReadOnly so the backup cannot change it; the destination uses
                // ReadWriteCreate so a missing backup file is created.
                var srcCsb = new SqliteConnectionStringBuilder
                {
                    DataSource = sourceDbPath,
                    Mode = SqliteOpenMode.ReadOnly,
                    Cache = SqliteCacheMode.Shared
                };

                var dstCsb = new SqliteConnectionStringBuilder
                {
                    DataSource = destinationDbPath,
                    Mode = SqliteOpenMode.ReadWriteCreate,
                    Cache = SqliteCacheMode.Shared
                };

                FileInfo sourceFileInfo = new FileInfo(sourceDbPath);
                using (var srcConn = new SqliteConnection(srcCsb.ConnectionString))
                {
                    using (var dstConn = new SqliteConnection(dstCsb.ConnectionString))
                    {
                        _logger.LogDebug("[{name}] Backing up database : '{source}' (size: {size}) to '{destination}'", nameof(BackupDatabase), sourceDbPath, destinationDbPath, FileUtils.FormatFileSize(sourceFileInfo.Length));
                        srcConn.Open();
                        dstConn.Open();
                        using (var cmd = srcConn.CreateCommand())
                        {
                            // Both connections wait up to 10 s on locks before the backup step
                            // raises a busy error.
                            cmd.CommandText = "PRAGMA busy_timeout = 10000;";
                            cmd.ExecuteNonQuery();
                        }
                        using (var cmd = dstConn.CreateCommand())
                        {
                            cmd.CommandText = "PRAGMA busy_timeout = 10000;";
                            cmd.ExecuteNonQuery();
                        }
                        // Copies the source's main database page by page into the destination
                        // connection, replacing whatever the destination held before.
                        srcConn.BackupDatabase(dstConn);
                    }
                }

                return OperationResult.Ok("Database backup completed successfully.");
            }
            catch (SqliteException ex)
            {
                _logger.LogError(ex, "[{name}] SQLite error during database backup. ErrorCode: {errorCode}, ExtendedErrorCode: {extendedErrorCode}", nameof(BackupDatabase), ex.SqliteErrorCode, ex.SqliteExtendedErrorCode);
                var failureCode = MapSqliteExceptionErrorCode(ex);
                return OperationResult.Fail("SQLite error during database backup: " + ex.Message, failureCode);
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "[{name}] Error during database backup.", nameof(BackupDatabase));
                return OperationResult.Fail("Error during database backup: " + ex.Message, "Unknown");
            }
        }
        /// <summary>
        /// Wraps ExecuteWrite with a retry loop to handle SQLITE_BUSY and SQLITE_LOCKED errors.
        /// Retries up to MAX_CONNECTION_RETRIES times with an increasing delay.
        /// </summary>
        public static OperationResult ExecuteWriteWithRetry(string dbPath, Func<IDbConnection, IDbTransaction, int, int> work, int maxAttempts = MAX_CONNECTION_RETRIES)
        {
            // Zero or negative counts are clamped so that at least one attempt is always made.
            if (maxAttempts < 1)
            {
                _logger.LogWarning("[{name}] maxAttempts less than 1; defaulting to 1.", nameof(ExecuteWriteWithRetry));
                maxAttempts = 1;
            }
            for (int attempt = 1; attempt <= maxAttempts; attempt++)
            {
                OperationResult result = ExecuteWrite(dbPath, work);
                if (result.Success)
                {
                    return result;
                }

                // Only busy and locked failures are repeated; NoRowsAffected, DatabaseNotFound,
                // BadParameter and Unknown results are returned unchanged the first time they
                // occur.
                if (result.FailureCode != "SQLiteBusy" && result.FailureCode != "SQLiteLocked")
                {
                    if (result.FailureCode == "NoRowsAffected")
                    {
                        _logger.LogWarning("[{name}] Write operation did not affect any rows.", nameof(ExecuteWriteWithRetry));
                    }
                    else
                    {
                        _logger.LogError("[{name}] Write operation failed with non-retryable error: ({failureCode}) - '{errorMessage}'.", nameof(ExecuteWriteWithRetry), result.FailureCode, result.Message);
                    }
                    return result;
                }
                _logger.LogError("[{name}] The following error occurred (attempt #{attempt}): ({failureCode}) - '{errorMessage}'.", nameof(ExecuteWriteWithRetry), attempt, result.FailureCode, result.Message);

                // The last attempt returns here without sleeping, replacing the message while
                // keeping the busy or locked failure code.
                if (attempt >= maxAttempts)
                {
                    _logger.LogError("[{name}] Maximum retry attempts reached ({attempts}).", nameof(ExecuteWriteWithRetry), maxAttempts);
                    return OperationResult.Fail("Database is busy or locked. Maximum retry attempts reached. '" + result.FailureCode + "'", result.FailureCode);
                }

                // Quadratic backoff: attempt 1 waits 100 ms, attempt 2 waits 400 ms and attempt 3
                // waits 900 ms. With the default 8 attempts, the seven pauses total 14000 ms on
                // top of each call's own busy timeout.
                System.Threading.Thread.Sleep(100 * attempt * attempt);
            }
            // Every pass either returns or moves on to another attempt, and the final attempt
            // always returns, so this fallback only gives the method a return on every path.
            _logger.LogError("[{name}] Unreachable code reached in ExecuteWriteWithRetry.", nameof(ExecuteWriteWithRetry));
            return OperationResult.Fail("Unreachable code reached.", "Unknown");
        }
    }
}
