/*
 * Keeps alarm triggers attached to a log sheet entry after the entry's timestamp key is edited.
 * Handle acts only on Updated events, and only when the application database file already exists.
 * It builds the new key from the first two fields of the event's change details. When that key
 * differs from the event's LogSheetKey, it hands both keys to UpdateAlarmsLogSheetRecordKeyCommand
 * and returns that command's result. Exceptions raised inside the body are logged and returned as
 * a Fail result instead of propagating.
 */
using System;
using System.IO;
using System.Text.Json;
using System.Threading;

using Microsoft.Extensions.Configuration;
using PELTENOR.Core.Features.Applications.Commands;
using PELTENOR.Core.Infrastructure.Domain;
using PELTENOR.Data;
using PELTENOR.LegacyCOM.Interop.QWAccess60;
using PELTENOR.Logging;
using PELTENOR.Shared;

namespace PELTENOR.Core.Features.Alarms.Commands
{
    public sealed class UpdateAlarmsOnLogSheetEntryChangeHandler
        : DomainEventHandler<LogSheetEntryChangeEvent>
    {
        private static readonly QWLogger _logger = new QWLogger(
            typeof(UpdateAlarmsOnLogSheetEntryChangeHandler), false);
        private static readonly QWLogger _timingLogger = new QWLogger(
           typeof(UpdateAlarmsOnLogSheetEntryChangeHandler), true);

        public override OperationResult Handle(LogSheetEntryChangeEvent domainEvent, CancellationToken ct)
        {
            return new ExecutionTimer(_timingLogger, nameof(Handle)).Using(logger =>
            {
                try
                {
                    // Created and Deleted events return NothingToDo here.
                    if (domainEvent.ChangeType != LogSheetEntryChangeType.Updated)
                    {
                        return OperationResult.NothingToDo("Change type not handled.");
                    }

                    // Checks the file first, so an application with no database yet gets
                    // NothingToDo rather than an error from the command.
                    if (!File.Exists(QWApplicationDbContext.GetDatabaseFilePath(domainEvent.ApplicationFilePath)))
                    {
                        return OperationResult.NothingToDo("Database file does not exist yet.");
                    }

                    // A plain comma split with no CSV quote handling; fewer than two fields cannot
                    // supply both a date and a time.
                    var detailParts = domainEvent.ChangeDetailsCSV.Split(',');
                    if (detailParts.Length < 2)
                    {
                        return OperationResult.InvalidParameters("Insufficient change details. '" + domainEvent.ChangeDetailsCSV + "'");
                    }
                    // Trims each part, strips double quotes and joins them with a space. For
                    // example, fields "d" and "t" become d t. Any fields after the second are
                    // ignored.
                    var newDateString = detailParts[0].Trim().Replace("\"", "") + " " + detailParts[1].Trim().Replace("\"", "");
                    // If the joined text does not parse, InvalidParameters returns that text so
                    // the bad input is visible to the caller.
                    if (QWFileExtensions.TryParseNormalizedDateTime(newDateString, out DateTime newKey) == false)
                    {
                        return OperationResult.InvalidParameters("New LogSheetRecordKey '" + newDateString + "' is not valid.");
                    }

                    _logger.LogDebug("[{name}] Original LogSheetRecordKey: {originalKey}, New LogSheetRecordKey: {newKey}",
                        nameof(Handle), domainEvent.LogSheetKey, newKey);

                    // DateTime equality compares the exact value; an unchanged key skips the
                    // database write entirely.
                    if (newKey != domainEvent.LogSheetKey)
                    {
                        // A new command is built per event because its database path comes from
                        // this event's ApplicationFilePath.
                        var cmd = new UpdateAlarmsLogSheetRecordKeyCommand(domainEvent.ApplicationFilePath);
                        return cmd.Execute(new UpdateAlarmsLogSheetRecordKeyCommand.Options
                        {
                            OriginalLogSheetRecordKey = domainEvent.LogSheetKey,
                            NewLogSheetRecordKey = newKey,
                        });
                    }

                    return OperationResult.NothingToDo("LogSheetRecordKey did not change.");
                }
                catch (Exception ex)
                {
                    // The exception message is logged and also copied into the Fail result.
                    _logger.LogError(ex, "[{name}] Exception occurred while handling {event}: {message}",
                        nameof(Handle), nameof(LogSheetEntryChangeEvent), ex.Message);
                    return OperationResult.Fail("Exception occurred while handling LogSheetEntryChangeEvent: " + ex.Message);
                }
            });
        }
    }
}
