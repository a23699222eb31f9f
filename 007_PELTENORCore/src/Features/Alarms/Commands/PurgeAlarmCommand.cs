/*
 * Deletes the given alarm triggers together with their limits and actions, then removes alarms
 * that have no triggers left. All of this happens in one write handed to
 * SQLiteWriter.ExecuteWriteWithRetry on the application's database file. Validate turns null or
 * empty input into a result before any database work. The four deletes share the connection and
 * transaction the helper supplies. The outcome is logged at debug, warning or error level,
 * depending on the result, and then returned.
 */
using System;

using Dapper;

using PELTENOR.Core.Features.Alarms.Commands;
using PELTENOR.Core.Infrastructure.Data;
using PELTENOR.Data;
using PELTENOR.Logging;
using PELTENOR.Shared;

namespace PELTENOR.Core.Features.Alarms.Commands
{
    /// <summary>
    /// A command to purge alarm triggers from the database.
    /// </summary>
    /// <remarks>No events are triggered when purging alarms, since it is an internal operation that should not affect the UI or other features.</remarks>
    public sealed class PurgeAlarmCommand
    {
        private static readonly QWLogger _logger = new QWLogger(typeof(PurgeAlarmCommand), false);
        private static readonly QWLogger _timingLogger = new QWLogger(typeof(PurgeAlarmCommand), true);
        private readonly string _qwApplicationFilePath;

        public PurgeAlarmCommand(string qwApplicationFilePath)
        {
            this._qwApplicationFilePath = qwApplicationFilePath;
        }

        /// <summary>
        /// Null options count as invalid parameters. A missing or empty id list, or one made only
        /// of Guid.Empty, is NothingToDo, which Execute returns as is. A list mixing empty and real
        /// ids passes, and the empty ids simply match no rows.
        /// </summary>
        private OperationResult Validate(Options options)
        {
            if (options == null)
            {
                return OperationResult.InvalidParameters("Options cannot be null.");
            }
            else if (options.AlarmTriggerIds == null || options.AlarmTriggerIds.Length == 0)
            {
                return OperationResult.NothingToDo("No alarm trigger ids provided.");
            }
            else if (Array.TrueForAll(options.AlarmTriggerIds, (id) => id == Guid.Empty))
            {
                return OperationResult.NothingToDo("No valid alarm trigger ids provided.");
            }
            return OperationResult.Ok();
        }

        public OperationResult Execute(Options options)
        {
            return new ExecutionTimer(_timingLogger, nameof(Execute)).Using((timer) =>
            {
                OperationResult result = Validate(options);
                if (!result.Success) return result;

                // Let's purge the alarm triggers from the database.
                result = SQLiteWriter.ExecuteWriteWithRetry(QWApplicationDbContext.GetDatabaseFilePath(_qwApplicationFilePath), (connection, transaction, timeout) =>
                {
                    // Limit and action rows are deleted before their triggers, so none is left
                    // pointing at a removed trigger. Dapper expands the array into one parameter
                    // per id for IN. The last delete removes every alarm without triggers, not
                    // only alarms of the given ids. The delegate returns the sum of affected rows,
                    // e.g. 2 limits + 3 actions + 1 trigger + 1 alarm = 7.
                    return connection.Execute("DELETE FROM AlarmTriggerLimits WHERE AlarmTriggerId IN @idsToDelete",
                                new { idsToDelete = options.AlarmTriggerIds }, transaction: transaction, commandTimeout: timeout) +
                            connection.Execute("DELETE FROM AlarmTriggerActions WHERE AlarmTriggerId IN @idsToDelete",
                                new { idsToDelete = options.AlarmTriggerIds }, transaction: transaction, commandTimeout: timeout) +
                            connection.Execute("DELETE FROM AlarmTriggers WHERE Id IN @idsToDelete",
                                new { idsToDelete = options.AlarmTriggerIds }, transaction: transaction, commandTimeout: timeout) +
                            connection.Execute("DELETE FROM Alarms WHERE NOT EXISTS(SELECT 1 FROM AlarmTriggers WHERE AlarmTriggers.AlarmId = Alarms.Id)",
                                transaction: transaction, commandTimeout: timeout);
                }, 8);
            
                // Good, we have purged alarms. The result now will be propagated to the caller.
                // We also send a debug log to help diagnose possible purge errors.
                if (result.Success)
                {
                    _logger.LogDebug("[{name}] Purged alarm triggers. Result: {message}", nameof(Execute), result.Message);
                }
                else if (result.FailureCode == "DatabaseNotFound" ||
                         result.FailureCode == "NoRowsAffected")
                {
                    // These two codes mean there was nothing to purge, so they are logged as a
                    // warning; any other failure code is logged as an error.
                    _logger.LogWarning("[{name}] No alarm triggers to purge. Result: ({failure}) {message}.", nameof(Execute), result.FailureCode, result.Message);
                }
                else
                {
                    _logger.LogError("[{name}] Failed to purge alarm triggers. Result: {message} -> {errorCode}", nameof(Execute), result.Message, result.FailureCode);
                }

                return result;
            });
        }

        /// <summary>
        /// AlarmTriggerIds may be null or empty; Validate reports that as NothingToDo.
        /// </summary>
        public class Options
        {
            /// <summary>
            /// The unique identifiers of the alarm triggers to purge.
            /// </summary>
            public Guid[] AlarmTriggerIds { get; set; }
        }
    }
}
