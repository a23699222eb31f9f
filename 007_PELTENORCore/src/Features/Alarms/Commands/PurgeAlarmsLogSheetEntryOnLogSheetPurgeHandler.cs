/*
 * When a log sheet entry is purged, finds the alarm triggers recorded under that entry's key and
 * purges them with PurgeAlarmCommand. A missing database file is reported as NothingToDo without
 * running any query. Any exception is logged and returned as a failed result.
 */
using System;
using System.IO;
using System.Linq;

using PELTENOR.Core.Data;
using PELTENOR.Core.Features.Alarms.Commands;
using PELTENOR.Core.Features.Alarms.Queries;
using PELTENOR.Core.Features.Applications.Commands;
using PELTENOR.Core.Infrastructure.Domain;
using PELTENOR.Data;
using PELTENOR.Logging;
using PELTENOR.Shared;

namespace PELTENOR.Core.Features.Alarms.Commands
{
    public sealed class PurgeAlarmsLogSheetEntryOnLogSheetPurgeHandler : DomainEventHandler<LogSheetEntryPurgeEvent>
    {
        private static readonly QWLogger _logger = new QWLogger(typeof(PurgeAlarmsLogSheetEntryOnLogSheetPurgeHandler), false);
        private static readonly QWLogger _timingLogger = new QWLogger(typeof(PurgeAlarmsLogSheetEntryOnLogSheetPurgeHandler), true);

        public override OperationResult Handle(LogSheetEntryPurgeEvent domainEvent, System.Threading.CancellationToken ct)
        {
            return new ExecutionTimer(_timingLogger, nameof(Handle)).Using((logger) =>
            {
                try
                {
                    // Checked first, so an application with no database yet yields NothingToDo
                    // instead of reaching the query and the purge.
                    if (!File.Exists(QWApplicationDbContext.GetDatabaseFilePath(domainEvent.ApplicationFilePath)))
                    {
                        return OperationResult.NothingToDo("Database file does not exist yet.");
                    }

                    // An empty id array is acceptable here, because PurgeAlarmCommand's validation
                    // turns it into NothingToDo.
                    Guid[] alarmTriggerIds = FetchAlarmTriggerIdsForLogsheetRecordKey(domainEvent.ApplicationFilePath, domainEvent.LogSheetKey);
                    PurgeAlarmCommand cmd = new PurgeAlarmCommand(domainEvent.ApplicationFilePath);
                    return cmd.Execute(new PurgeAlarmCommand.Options() { AlarmTriggerIds = alarmTriggerIds });
                }
                catch (Exception ex)
                {
                    _logger.LogError(ex, "[{name}] Exception occurred while handling {event}: {message}", nameof(Handle), nameof(LogSheetEntryPurgeEvent), ex.Message);
                    return OperationResult.Fail("Exception occurred while handling LogSheetEntryPurgeEvent: " + ex.Message);
                }
            });
        }

        private Guid[] FetchAlarmTriggerIdsForLogsheetRecordKey(string qwApplicationFilePath, DateTime logSheetRecordKey)
        {
            // Uses a read-only context that is disposed before the purge opens its own write
            // connection. LogsheetRecordKey must equal the event's DateTime exactly for a trigger
            // to be selected.
            using (var context = QWDbContextFactory.CreateApplication(QWApplicationDbContext.BuildConnectionString(qwApplicationFilePath), trackChanges: false, readOnly: true))
            {
                return context.AlarmTriggers.Where(at => at.LogsheetRecordKey == logSheetRecordKey).Select(at => at.Id).ToArray();
            }
        }
    }
}
