using Microsoft.EntityFrameworkCore;
using PELTENOR.Core.Configuration.Options;
using PELTENOR.Core.Data;
using PELTENOR.Core.Infrastructure.Data;
using PELTENOR.Data;
using PELTENOR.Data.ApplicationModels;
using PELTENOR.Data.AuditLogModels;
using PELTENOR.Logging;
using PELTENOR.Shared;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace PELTENOR.Core.Features.AuditLogs.Commands
{
    /// <summary>
    /// Provides functionality to migrate document history entries from a PriroMex application
    /// database into the corresponding PriroMex Audit Log (QWA) database.
    /// </summary>
    /// <remarks>This class is designed to facilitate the migration of legacy PriroMex data into a more
    /// modern format by transferring document history entries into the audit log database. If the transfer is
    /// successful, the original document history entries are deleted from the PriroMex database.</remarks>
    public sealed class MigrateDocumentHistoriesToAuditLogsCommand
    {
        private static readonly QWLogger _timingLogger = new QWLogger(typeof(MigrateDocumentHistoriesToAuditLogsCommand));
        private static readonly QWLogger _logger = new QWLogger(typeof(MigrateDocumentHistoriesToAuditLogsCommand));
        private static readonly object _syncRoot = new object();
        /// <summary>
        /// Keyed by application path without regard to case, so two spellings that differ only in
        /// case share one running migration.
        /// </summary>
        private static readonly Dictionary<string, Task<OperationResult>> _runningTasks = new Dictionary<string, Task<OperationResult>>(StringComparer.OrdinalIgnoreCase);

        /// <summary>
        /// Setting name written to the audit log database once the document histories have been
        /// copied; its presence makes later runs skip the copy.
        /// </summary>
        private const string MIGRATION_MARKER = "DocumentHistoryMigration";

        /// <summary>
        /// Runs (Async) the migration process for the specified application.
        /// </summary>
        /// <param name="applicationPath">
        /// The file path to the application whose document histories are to be migrated. This parameter cannot be <see langword="null"/> or empty.
        /// </param>
        /// <param name="cancellationToken">A token that allows the operation to be canceled.</param>
        /// <returns>A task that represents the asynchronous operation. The task result contains an <see cref="OperationResult"/>
        /// indicating the success or failure of the migration and any relevant details.</returns>
        public Task<OperationResult> ExecuteAsync(string applicationPath, CancellationToken cancellationToken = default)
        {
            // A missing file returns a completed result straight away and no background task is
            // queued or recorded.
            if (!File.Exists(applicationPath))
            {
                return Task.FromResult(OperationResult.FileDoesNotExist(applicationPath));
            }
            lock (_syncRoot)
            {
                // A caller asking for the same path while a migration runs gets the same task back
                // instead of a second, competing copy. Completed tasks are replaced on the next
                // call.
                if (_runningTasks.TryGetValue(applicationPath, out var runningTask) && !runningTask.IsCompleted)
                {
                    return runningTask; // Return the existing task if it's still running
                }
                // Passing the token to Task.Run means a token cancelled before the task starts
                // yields a cancelled task without ever calling Execute.
                var task = Task.Run(() =>
                {
                    return this.Execute(applicationPath, cancellationToken);
                }, cancellationToken);
                _runningTasks[applicationPath] = task;
                return task;
            }
        }

        /// <summary>
        /// Executes the migration process for the specified application. 
        /// </summary>
        /// <param name="applicationPath">The file path to the application whose document histories are to be migrated. This parameter cannot be <see
        /// langword="null"/> or empty.</param>
        /// <param name="cancellationToken">Setting this cancel-token will act as a request to cancel the migration process.</param>
        /// <returns>
        /// An <see cref="OperationResult"/> indicating the success or failure of the migration and any relevant details.
        /// </returns>
        public OperationResult Execute(string applicationPath, CancellationToken cancellationToken)
        {
            return new ExecutionTimer(_timingLogger, nameof(this.Execute)).Using(logger /* this is intentional: timer should be a local name */ =>
            {
                /*
                    * 
                    * Reason: This migration was intentionally written to run synchronously. Because it is triggered when a 
                    * document is loaded and we do not want other tasks that needs to load the document to retrieve old 
                    * and or incomplete information while the migration is still in progress.
                    * 
                    * We target specific application databases (we do not do global).
                    *  
                    */

                if (!File.Exists(applicationPath))
                {
                    return OperationResult.FileDoesNotExist(applicationPath);
                }

                // Cancellation is checked before any database is opened, so a cancelled request
                // leaves both databases untouched.
                cancellationToken.ThrowIfCancellationRequested();

                try
                {
                    var connectionString = QWApplicationDbContext.BuildConnectionString(applicationPath);

                    /*
                     * The order in which the data host contexts are actually created is important:
                     * 
                     *   1. The audit/log database context is created first.
                     *   2. The priromex application database context is created next.
                     *   3. The application document histories will be read from the application database 
                     *      and written to the PriroMex Audit Log (QWA) database
                     *   4. And lastly the application database document histories will be removed (cleared).
                     */
                    using (var dbAuditLogContext = QWDbContextFactory.CreateAuditLog(SharedConfigOptions.Create().Connections, applicationPath))
                    using (var dbAppContext = QWDbContextFactory.CreateApplication(connectionString))
                    {
                        /* Grab the document histories and migrate them to the QWA database */
                        var documentHistories = dbAppContext.DocumentHistories
                                                            .AsNoTracking()
                                                            .ToList();
                        // An empty table returns early, so the delete and the vacuum below only
                        // run when there was something to migrate.
                        if (!documentHistories.Any())
                        {
                            return OperationResult.NothingToDo("No document history entries found to migrate.");
                        }

                        /* Once migrated, delete the document histories from the application database */
                        this.DoMigration(dbAuditLogContext, dbAppContext, documentHistories, cancellationToken);
                        // Last chance to stop before the originals are removed. Once the audit
                        // entries are saved, a later run finds the marker and skips the copy, so
                        // cancelling here keeps the histories without duplicating them.
                        cancellationToken.ThrowIfCancellationRequested();
                        // Runs even when DoMigration returned early because of the marker, so
                        // histories left behind by an earlier interrupted run are cleared without
                        // being logged twice.
                        dbAppContext.Database.ExecuteSqlRaw("DELETE FROM DocumentHistories");
                    }

                    // The vacuum is skipped when cancelled, but by now the deletion above has
                    // already been committed.
                    cancellationToken.ThrowIfCancellationRequested();
                    /* Vacuum and reclaim unused space in the database file */
                    SQLiteWriter.Vacuum(QWApplicationDbContext.GetDatabaseFilePath(applicationPath));
                }
                catch (OperationCanceledException) when (cancellationToken.IsCancellationRequested)
                {
                    // Only cancellations for this token are rethrown; any other
                    // OperationCanceledException falls through to the general handler and becomes
                    // a failed result.
                    throw; // Re-throw to propagate the cancellation request to the caller
                }
                catch (System.Exception ex)
                {
                    _logger.LogError(ex, "[{name}] An error occurred during the migration process.", nameof(this.Execute));
                    return OperationResult.Fail("Unexpected error occurred during the migration process: " + ex.Message);
                }
                return OperationResult.Ok("");

            });           
        }

        private void DoMigration(QWAuditLogsDbContext dbAuditLogContext, QWApplicationDbContext dbAppContext, List<DocumentHistory> documentHistories, CancellationToken cancellationToken)
        {
            // Holds the audit database file lock while checking the marker and saving, so two
            // processes cannot both pass the marker check and write the same entries.
            using (DbExclusiveFileLock.AcquireWhenSingleWriterEnforced(dbAuditLogContext, TimeSpan.FromSeconds(5), TimeSpan.FromSeconds(1)))
            {
                // Skip when the migration has already been recorded in the audit log database
                if (dbAuditLogContext.Settings.Any(s => s.Name == MIGRATION_MARKER))
                {
                    return; // already migrated
                }

                // One change id groups every entry written by this run, so the whole migration can
                // be found as a single change.
                var changeId = Uuid.NewUuidV7();
                foreach (var history in documentHistories)
                {
                    cancellationToken.ThrowIfCancellationRequested();
                    var app = FileUtils.ToUncPath(dbAppContext.GetApplicationFromConnectionString());
                    // Keeps a trailing "6" in the extension, so "X.QWS6" becomes "X.QWT6" and
                    // "X.QWS" becomes "X.QWT".
                    var appSuffix = app.EndsWith("6") ? "6" : "";
                    app = Path.ChangeExtension(app, "QWT" + appSuffix); //convert .QWS to .QWT
                    var log = new DocumentAuditLog()
                    {
                        ActorUserName = history.CreatedBy,
                        ChangeType = history.Action,
                        CreatedAtUtc = DateTime.UtcNow,
                        OccurredAtUtc = history.CreatedDateUtc,
                        ChangeId = changeId,
                        Source = FileUtils.GetExecutingProcessFileName() + " (document log migration)",
                        Application = Path.GetFileName(app),
                        SourceDocumentName = history.SourceDocumentName,
                        DocumentEntity = "Definition",
                        DocumentId = history.DocumentId ?? Guid.Empty,
                        MachineName = history.CreatedOnComputer,
                        ApplicationPath = app                    
                    };
                    dbAuditLogContext.DocumentAuditLogs.Add(log);
                }

                var migrationMarker = new PELTENOR.Data.AuditLogModels.Setting
                {
                    Name = MIGRATION_MARKER,
                    Value = DateTime.UtcNow.ToString("o")
                };
                // The marker goes in the same SaveChanges as the log entries, so either both are
                // stored or neither is. A failed save leaves no marker and the next run copies
                // again.
                dbAuditLogContext.Settings.Add(migrationMarker);
                /* Save once we are done writing. This commits both the document logs and the migration marker together.*/
                dbAuditLogContext.SaveChanges();
            }
        }
    }
}
