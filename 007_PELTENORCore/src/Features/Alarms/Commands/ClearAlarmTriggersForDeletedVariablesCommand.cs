/*
 * Clears every alarm trigger whose alarm variable is marked Deleted and that has no Clear action
 * yet, by passing those ids to a ClearAlarmTriggersCommand with a fixed reason. The inner command
 * is either supplied, so that several cleanups share its cached connection string, or built from
 * an application file path. Validate only rejects null options and fills a blank Source with the
 * qualified user name.
 */
#nullable enable
using PELTENOR.Data;
using PELTENOR.Data.ApplicationModels;
using PELTENOR.Logging;
using PELTENOR.Shared;
using System;
using System.Linq;

namespace PELTENOR.Core.Features.Alarms.Commands;

public sealed class ClearAlarmTriggersForDeletedVariablesCommand
{
    private static readonly QWLogger _logger = new(typeof(ClearAlarmTriggersForDeletedVariablesCommand), false);
    private static readonly QWLogger _timingLogger = new(typeof(ClearAlarmTriggersForDeletedVariablesCommand), true);

    private readonly ClearAlarmTriggersCommand _clearAlarmTriggersCommand;

    public ClearAlarmTriggersForDeletedVariablesCommand(ClearAlarmTriggersCommand clearAlarmTriggersCommand)
    {
        // Null is rejected at once here. The path overload builds its own inner command instead.
        _clearAlarmTriggersCommand = clearAlarmTriggersCommand ?? throw new ArgumentNullException(nameof(clearAlarmTriggersCommand));
    }

    public ClearAlarmTriggersForDeletedVariablesCommand(string qwApplicationFilePath)
    {
        _clearAlarmTriggersCommand = new(qwApplicationFilePath);
    }

    private ClearAlarmTriggersCommand ClearAlarmTriggersCommand => _clearAlarmTriggersCommand;

    private string ConnectionString => _clearAlarmTriggersCommand.ConnectionString;

    private OperationResult Validate(Options options)
    {
        if (options == null)
        {
            _logger.LogError("[{name}] Options cannot be null.", nameof(Validate));
            return OperationResult.InvalidParameters("Options cannot be null.");
        }

        // Validate has no nothing-to-do case, because whether any work exists is only known after
        // the query.
        if (string.IsNullOrWhiteSpace(options.Source))
        {
            options.Source = SecurityUtils.GetQualifiedUserName();
        }

        return OperationResult.Ok();
    }

    public OperationResult Execute(Options options)
    {
        return new ExecutionTimer(_timingLogger).Using(logger =>
        {
            OperationResult result = Validate(options);

            if (!result.Success)
            {
                return result;
            }

            Guid[] ids = FetchAllAlarmTriggerIdsAssociatedToDeletedVariables();

            // An empty query result ends the run as nothing-to-do without opening a writable
            // context.
            if (ids.Length == 0)
            {
                _logger.LogInfo("[{name}] No alarm triggers to clear.", nameof(Execute));
                return OperationResult.NothingToDo("No alarm triggers to clear.");
            }

            return ClearAlarmTriggersCommand.Execute(new()
            {
                AlarmTriggers = ids,
                Reason = "Alarm automatically cleared. Reason: Deleted variable.",
                Source = options.Source
            });
        });
    }

    private Guid[] FetchAllAlarmTriggerIdsAssociatedToDeletedVariables()
    {
        return new ExecutionTimer(_timingLogger).Using<Guid[]>(logger =>
        {
            using QWApplicationDbContext context = Data.QWDbContextFactory.CreateApplication(ConnectionString, true);
            string clearAction = AlarmTriggerActionTypes.Clear.ToString();

            // The spread materializes the ids while the context is still open, before it is
            // disposed.
            return [.. context.AlarmTriggers
                .Where(at => at.Alarm.ApplicationVariable.Deleted && !at.AlarmTriggerActions.Any(ata => ata.Type == clearAction))
                .Select(at => at.Id)];
        });
    }

    public sealed class Options
    {
        public string? Source { get; set; }
    }
}
