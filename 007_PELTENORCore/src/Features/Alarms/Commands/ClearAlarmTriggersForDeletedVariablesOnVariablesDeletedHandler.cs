/*
 * Reacts to a VariablesDeletedEvent by clearing the alarm triggers of deleted variables in that
 * event's application, recording the event's Source on each action. The command is built only
 * after the application's database file is found to exist.
 */
#nullable enable

using PELTENOR.Core.Features.Applications.Commands;
using PELTENOR.Core.Infrastructure.Domain;
using PELTENOR.Data;
using PELTENOR.Logging;
using PELTENOR.Shared;
using System;
using System.IO;
using System.Threading;

namespace PELTENOR.Core.Features.Alarms.Commands;

public sealed class ClearAlarmTriggersForDeletedVariablesOnVariablesDeletedHandler : DomainEventHandler<VariablesDeletedEvent>
{
    private static readonly QWLogger _logger = new(typeof(ClearAlarmTriggersForDeletedVariablesOnVariablesDeletedHandler), false);
    private static readonly QWLogger _timingLogger = new(typeof(ClearAlarmTriggersForDeletedVariablesOnVariablesDeletedHandler), true);

    public override OperationResult Handle(VariablesDeletedEvent domainEvent, CancellationToken ct)
    {
        return new ExecutionTimer(_timingLogger).Using(logger =>
        {
            // Any exception, including one from the file check or from the command, is logged and
            // returned as a Fail result carrying its message instead of being thrown to the
            // caller.
            try
            {
                // If the database file does not exist, nothing to do.
                if (!File.Exists(QWApplicationDbContext.GetDatabaseFilePath(domainEvent.ApplicationFilePath)))
                {
                    return OperationResult.NothingToDo("Database file does not exist yet.");
                }

                // A fresh command is built for each event, so its connection string and file info
                // come from this event's application path.
                ClearAlarmTriggersForDeletedVariablesCommand command = new(domainEvent.ApplicationFilePath);

                return command.Execute(new()
                {
                    Source = domainEvent.Source
                });
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "[{name}] Exception occurred while handling {event}: {message}", nameof(Handle), nameof(VariablesDeletedEvent), ex.Message);
                return OperationResult.Fail("Exception occurred while handling VariablesDeletedEvent: " + ex.Message);
            }
        });
    }
}
