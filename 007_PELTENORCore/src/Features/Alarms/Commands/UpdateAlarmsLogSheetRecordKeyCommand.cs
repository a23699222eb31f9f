/*
 * Moves alarm triggers from one log sheet record key to another in the application's SQLite
 * database. The database path comes from the application file path given to the constructor.
 * Execute runs inside an ExecutionTimer. It rejects null options, runs one parameterized UPDATE
 * through SQLiteWriter.ExecuteWriteWithRetry, then logs the outcome. A missing database or zero
 * affected rows has its failure code changed to "NothingToDo", so callers can tell a no-op from a
 * real write failure.
 */
using System;

using Dapper;
using PELTENOR.Core.Infrastructure.Data;
using PELTENOR.Data;
using PELTENOR.LegacyCOM.Interop.QWAccess60;
using PELTENOR.Logging;
using PELTENOR.Shared;

namespace PELTENOR.Core.Features.Alarms.Commands
{
    public sealed class UpdateAlarmsLogSheetRecordKeyCommand
    {
        /// <summary>
        /// _timingLogger is the logger handed to ExecutionTimer; _logger carries this command's own
        /// validation and result messages.
        /// </summary>
        private static readonly QWLogger _logger = new QWLogger(
            typeof(UpdateAlarmsLogSheetRecordKeyCommand), false);
        private static readonly QWLogger _timingLogger = new QWLogger(
           typeof(UpdateAlarmsLogSheetRecordKeyCommand), true);

        /// <summary>
        /// The database path is not stored; each Execute derives it from this value through
        /// QWApplicationDbContext.GetDatabaseFilePath.
        /// </summary>
        private readonly string _qwApplicationFilePath;

        public UpdateAlarmsLogSheetRecordKeyCommand(string qwApplicationFilePath)
        {
            _qwApplicationFilePath = qwApplicationFilePath;
        }

        /// <summary>
        /// Only null is rejected; the two keys are not compared, so equal keys still reach the
        /// UPDATE.
        /// </summary>
        private OperationResult Validate(Options options)
        {
            if (options == null)
            {
                _logger.LogError("[{name}] Options parameter is null.", nameof(Validate));
                return OperationResult.InvalidParameters("Options cannot be null.");
            }
            return OperationResult.Ok();
        }


        public OperationResult Execute(Options options)
        {
            return new ExecutionTimer(_timingLogger, nameof(Execute)).Using(timer =>
            {

                // Validate options
                var validationResult = Validate(options);
                if (!validationResult.Success)
                {
                    return validationResult;
                }

                // Matches on the exact old key, so every AlarmTriggers row for that log sheet
                // entry moves to the new key together. The keys go in as parameters rather than as
                // text in the SQL.
                var sql = @"UPDATE AlarmTriggers SET LogsheetRecordKey = @newKey WHERE LogsheetRecordKey = @oldKey";

                OperationResult opResult = SQLiteWriter.ExecuteWriteWithRetry(
                    dbPath: QWApplicationDbContext.GetDatabaseFilePath(_qwApplicationFilePath),
                    work: (connection, transaction, commandTimeout) =>
                    {
                        // Runs on the connection, transaction and timeout the writer supplies, and
                        // returns Dapper's affected-row count to it.
                        return connection.Execute(
                            sql: sql,
                            param: new
                            {
                                oldKey = options.OriginalLogSheetRecordKey,
                                newKey = options.NewLogSheetRecordKey,
                            },
                            transaction: transaction,
                            commandTimeout: commandTimeout);
                    }
                );

                if (opResult.Success)
                {
                    _logger.LogDebug("[{name}] Updated LogSheetRecordKey from '{original}' to '{new}'. Result: {result}",
                        nameof(Execute), options.OriginalLogSheetRecordKey, options.NewLogSheetRecordKey, opResult.Message);
                }
                else if (opResult.FailureCode == SQLiteErrorCode.DatabaseNotFound.ToString())
                {
                    opResult.FailureCode = "NothingToDo";
                    _logger.LogWarning("[{name}] No record LogSheetRecordKey updated. From '{original}' to '{new}'. Result: {result}. No application database to update.",
                        nameof(Execute), options.OriginalLogSheetRecordKey, options.NewLogSheetRecordKey, opResult.Message);
                }
                else if(opResult.FailureCode == SQLiteErrorCode.NoRowsAffected.ToString())
                {
                    // Zero matched rows, for example when no alarm was ever raised for the
                    // original key, is also reported as NothingToDo.
                    opResult.FailureCode = "NothingToDo";
                    _logger.LogWarning("[{name}] No record LogSheetRecordKey updated. From '{original}' to '{new}'. Result: {result}. Most likely no alarms existed for original key.",
                        nameof(Execute), options.OriginalLogSheetRecordKey, options.NewLogSheetRecordKey, opResult.Message);
                }
                else
                {
                    // Any other code, such as a busy or locked database, is returned unchanged and
                    // logged as an error.
                    _logger.LogError("[{name}] Failed to update LogSheetRecordKey from '{original}' to '{new}'. Result: {result} -> {errorCode}",
                        nameof(Execute), options.OriginalLogSheetRecordKey, options.NewLogSheetRecordKey, opResult.Message, opResult.FailureCode);
                }
                return opResult;
            });
        }

        /// <summary>
        /// Both keys are DateTime values identifying a log sheet entry; the WHERE clause uses
        /// Original and the SET clause uses New.
        /// </summary>
        public sealed class Options
        {
            public DateTime OriginalLogSheetRecordKey { get; set; }
            public DateTime NewLogSheetRecordKey { get; set; }

        }
    }
}
