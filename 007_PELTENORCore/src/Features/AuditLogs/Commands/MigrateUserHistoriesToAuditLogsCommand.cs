using Microsoft.EntityFrameworkCore;
using PELTENOR.Core.Configuration.Options;
using PELTENOR.Core.Data;
using PELTENOR.Core.Features.Users.Commands;
using PELTENOR.Core.Infrastructure.Data;
using PELTENOR.Data;
using PELTENOR.Data.AuditLogModels;
using PELTENOR.Data.Models;
using PELTENOR.Logging;
using PELTENOR.Shared;
using System;
using System.IO;
using System.Linq;
using System.Threading.Tasks;

namespace PELTENOR.Core.Features.AuditLogs.Commands
{
    /// <summary>
    /// Provides functionality to transfer user history entries from the user 
    /// database into the corresponding PriroMex Audit Log (QWA) database.
    /// </summary>
    /// <remarks>This class is designed to facilitate the transfer of legacy PriroMex data into a more
    /// modern format by moving user history entries into the audit log database. If the transfer is
    /// successful, the original user history entries are deleted from the user database.</remarks>
    public sealed class MigrateUserHistoriesToAuditLogsCommand
    {
        private static readonly QWLogger _timingLogger = new QWLogger(typeof(MigrateUserHistoriesToAuditLogsCommand));
        private static readonly QWLogger _logger = new QWLogger(typeof(MigrateUserHistoriesToAuditLogsCommand));
        private static readonly object _syncRoot = new object();
        /// <summary>
        /// One shared task for all instances, because this migration targets the single user
        /// database and not a per-file one.
        /// </summary>
        private static Task<OperationResult> _runningTask = null;

        /// <summary>
        /// Runs (Async) the migration process for any user histories found.
        /// </summary>
        /// <returns>A task that represents the asynchronous operation. The task result contains an <see cref="OperationResult"/>
        /// indicating the success or failure of the migration and any relevant details.</returns>
        public Task<OperationResult> ExecuteAsync()
        {
            lock (_syncRoot)
            {
                // Concurrent callers share the task that is already running; a finished task is
                // replaced by a new run.
                if (_runningTask != null && !_runningTask.IsCompleted)
                {
                    return _runningTask; // Return the existing task if it's still running
                }
                _runningTask = Task.Run(() =>
                {
                    return this.Execute();
                });
                return _runningTask;
            }
        }


        /// <summary>
        /// Executes the migration process for any user histories found.
        /// </summary>
        /// <returns>
        /// An <see cref="OperationResult"/> indicating the success or failure of the migration and any relevant details.
        /// </returns>
        public OperationResult Execute()
        {
            return new ExecutionTimer(_timingLogger, nameof(this.Execute)).Using(logger /* this is intentional: timer should be a local name */ =>
            {
                /*
                    * Reason: This migration was intentionally written to run synchronously. Because it is triggered when a 
                    * document is loaded and we do not want other tasks that needs to load the document to retrieve old 
                    * and or incomplete information while the migration is still in progress.
                    *  
                    */
                try
                {
                    var config = SharedConfigOptions.Create();

                    //Step 1: Create the audit log database context first
                    using (var dbAudit = QWDbContextFactory.CreateAuditLog(config.Connections))
                    using (var dbUserApp = QWDbContextFactory.Create(config.Connections))
                    {
                        //Step 2: Query the UserHistories table in SQLQW.db
                        var userHistories = dbUserApp.UserHistories;

                        if (!userHistories.Any())
                        {
                            return OperationResult.NothingToDo("No user history entries found to migrate.");
                        }

                        //Step 3: Archive the database before migrating
                        if (!ArchiveDb(config.Connections))
                        {
                            return OperationResult.Fail("Failed to archive the database before migration. See logs for more details.");
                        }

                        // Step 4: Transfer to AuditLog database
                        int count = 0;
                        var changeId = Uuid.NewUuidV7();
                        foreach (var history in userHistories)
                        {
                            count++;

                            // Handle DateTimeKind - assume local time and convert to UTC
                            var occurredAtUtc = DateTime.SpecifyKind(history.ChangedAt, DateTimeKind.Local).ToUniversalTime();

                            // Login rows become authentication entries, so they carry no change
                            // id, field name or values.
                            if (history.ChangedFieldName == "LastLoginDate")
                            {
                                // LastLoginDate p/table records go to AuthenticationAuditLogs
                                var authLog = new AuthenticationAuditLog
                                {
                                    AuthenticationType = "Login",
                                    CreatedAtUtc = DateTime.UtcNow,
                                    OccurredAtUtc = occurredAtUtc,
                                    IsSuccessful = true,
                                    TargetUserName = history.UserName,
                                    TargetUserId = history.UserID,
                                    MachineName = "N/A",
                                    Source = FileUtils.GetExecutingProcessFileName() + " (user log migration)"
                                };
                                dbAudit.AuthenticationAuditLogs.Add(authLog);
                            }
                            else
                            {
                                // All other records go to UserAuditLogs
                                var userLog = new UserAuditLog
                                {
                                    ActorUserName = history.ChangedBy,
                                    ChangeId = changeId,
                                    ChangeType = history.ChangeType,
                                    FieldName = history.ChangedFieldName,
                                    OldValue = GetFieldValue(history.ChangedFieldName, history.OldValue),
                                    NewValue = GetFieldValue(history.ChangedFieldName, history.NewValue),
                                    CreatedAtUtc = DateTime.UtcNow,
                                    OccurredAtUtc = occurredAtUtc,
                                    TargetUserName = history.UserName,
                                    TargetUserId = history.UserID,
                                    MachineName = "N/A",
                                    Source = FileUtils.GetExecutingProcessFileName() + " (migration)"
                                };
                                dbAudit.UserAuditLogs.Add(userLog);
                            }

                            dbUserApp.Remove(history);
                            // Saves every 100 rows to keep tracked changes bounded; 250 rows give
                            // saves at 100 and 200 and the rest after the loop. Audit rows are
                            // saved before the deletes, so a failure between the two saves can
                            // leave a batch in both databases.
                            if (count % 100 == 0)
                            {
                                dbAudit.SaveChanges();
                                dbUserApp.SaveChanges();
                            }
                        };
                        dbAudit.SaveChanges();
                        dbUserApp.SaveChanges();
                    }
                    // Runs only after both final saves succeed; any exception above skips it and
                    // returns a failed result.
                    var securityDbOptimizer = new OptimizeSecurityDBCommand();
                    securityDbOptimizer.Execute();
                }
                catch (System.Exception ex)
                {
                    _logger.LogError(ex, "[{name}] An error occurred during the migration process.", nameof(this.Execute));
                    return OperationResult.Fail("Unexpected error occurred during the migration process: " + ex.Message);
                }
                return OperationResult.Ok("");

            });
        }

        private string GetFieldValue(string fieldName, object value)
        {
            // Null and DBNull both become an empty string, so a missing value and an empty one
            // look the same in the audit log.
            if (value == null || value == System.DBNull.Value)
            {
                return string.Empty;
            }

            switch (fieldName)
            {
                case "Permissions":
                    // Flag fields hold an integer bit mask that is turned into a comma separated
                    // list of labels; a value that is not a number throws here and fails the whole
                    // migration.
                    return string.Join(", ", ((SecurityPermissionFlags)Convert.ToInt32(value)).GetFlagValues<SecurityPermissionFlags>(SecurityFlagsExtensions.GetPermissionLabel,
                                                                                                     SecurityPermissionFlags.Should_Show_If_No_Flags_Are_Set));

                case "Roles":
                    return string.Join(", ", ((SecurityRoleFlags)Convert.ToInt32(value)).GetFlagValues<SecurityRoleFlags>());

                case "Authentications":
                    return string.Join(", ", ((SecurityAuthenticationFlags)Convert.ToInt32(value)).GetFlagValues<SecurityAuthenticationFlags>(SecurityAuthenticationFlags.Never_Logged_In));

                default:
                    return value.ToString();
            }
        }

        private static bool ArchiveDb(SharedConfigConnectionsOptions connections)
        {
            var source = new Microsoft.Data.Sqlite.SqliteConnectionStringBuilder(connections.QWDb);

            //Backup the database to a temporary location before migrating
            var dbFile = source.DataSource;
            var backupPath = FileUtils.GetArchivePath(dbFile, "Migrate");
            var lockFilePath = SqliteQWDbContextInitializer.GetDatabaseLockFilePath(source);
            // The backup is taken under the database lock file so no other writer changes the file
            // mid copy; it waits up to five minutes, checking every second.
            using (DbExclusiveFileLock.Acquire(lockFilePath, timeout: TimeSpan.FromMinutes(5), retryDelay: TimeSpan.FromSeconds(1)))
            {
                var result = SQLiteWriter.BackupDatabase(dbFile, backupPath);
                if (!result.Success)
                {
                    _logger.LogError("[{name}] Failed to backup the database before migrating. Aborting migration. Error: {message}", nameof(Execute), result.Message);                    
                    return false;
                }
            }
            try
            {
                //Create a zip archive of the database backup
                var zipPath = Path.ChangeExtension(backupPath, ".QWZ");
                FileUtils.CreateZipFromFile(backupPath, zipPath);
                // The raw backup is deleted only after the zip has been created.
                File.Delete(backupPath);
            }            
            catch (Exception ex)
            {
                // A zip failure is only logged and still returns true, because the uncompressed
                // backup already exists and the migration may go ahead.
                _logger.LogError(ex, "[{name}] Failed to create zip archive of the database backup. Error: {message}", nameof(Execute), ex.Message);                
            }
            return true;
        }
    }
}
