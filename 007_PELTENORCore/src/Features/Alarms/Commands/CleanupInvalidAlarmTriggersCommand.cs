/*
 * Runs the two automatic alarm-trigger cleanups for one application file, first the one for
 * deleted variables and then the one for deleted rules, and folds their results into one. Both
 * sub-commands are built around the same ClearAlarmTriggersCommand, so they share its lazily built
 * connection string and file info. Validation stops the run when the options are null, when the
 * application file is absent, or when the file lies in a temporary folder.
 */
#nullable enable
using PELTENOR.Logging;
using PELTENOR.Shared;

namespace PELTENOR.Core.Features.Alarms.Commands;

public sealed class CleanupInvalidAlarmTriggersCommand
{
    private static readonly QWLogger _logger = new(typeof(CleanupInvalidAlarmTriggersCommand));
    private static readonly QWLogger _timingLogger = new(typeof(CleanupInvalidAlarmTriggersCommand), true);

    /// <summary>
    /// Shared inner command. It carries the application file path that Validate checks, and it is
    /// handed to both sub-commands.
    /// </summary>
    private readonly ClearAlarmTriggersCommand _clearAlarmTriggersCommand;

    public CleanupInvalidAlarmTriggersCommand(string qwApplicationFilePath)
    {
        _clearAlarmTriggersCommand = new(qwApplicationFilePath);
    }

    private ClearAlarmTriggersCommand ClearAlarmTriggersCommand => _clearAlarmTriggersCommand;

    private OperationResult Validate(Options options)
    {
        if (options == null)
        {
            _logger.LogError("[{name}] Options cannot be null.", nameof(Validate));
            return OperationResult.InvalidParameters("Options cannot be null.");
        }

        if (!System.IO.File.Exists(_clearAlarmTriggersCommand.ApplicationFilePath))
        {
            _logger.LogWarning("[{name}] Application file '{applicationFile}' does not exist. Skipping cleanup of invalid alarm triggers.", nameof(Validate), _clearAlarmTriggersCommand.ApplicationFilePath);
            return OperationResult.NothingToDo("Application file does not exist.");
        }

        if (PathUtils.IsFileInTempFolder(_clearAlarmTriggersCommand.ApplicationFilePath))
        {
            _logger.LogWarning("[{name}] Application file '{applicationFile}' is in a temporary folder. Skipping cleanup of invalid alarm triggers.", nameof(Validate), _clearAlarmTriggersCommand.ApplicationFilePath);
            return OperationResult.NothingToDo("Application file is in a temporary folder.");
        }

        return OperationResult.Ok();
    }

    public OperationResult Execute(CleanupInvalidAlarmTriggersCommand.Options options)
    {
        return new ExecutionTimer(_timingLogger).Using(logger =>
        {
            // When Validate returns a result whose Success is false, that result is passed back
            // unchanged and neither sub-command runs.
            OperationResult validationResult = Validate(options);
            if (!validationResult.Success)
            {
                return validationResult;
            }

            ClearAlarmTriggersForDeletedVariablesCommand clearDeletedVariablesCommand = new(ClearAlarmTriggersCommand!);
            ClearAlarmTriggersForDeletedRulesCommand clearDeletedRulesCommand = new(ClearAlarmTriggersCommand!);

            OperationResult invalidDeletedVariablesResult = clearDeletedVariablesCommand.Execute(new()
            {
                Source = options.Source
            });

            // The rules cleanup runs whatever the variables cleanup returned, so a failure in one
            // never skips the other.
            OperationResult invalidDeletedRulesResult = clearDeletedRulesCommand.Execute(new()
            {
                Source = options.Source
            });

            // The combined result is nothing-to-do only when both cleanups found nothing. One Ok
            // and one nothing-to-do falls through to Ok.
            if (invalidDeletedVariablesResult.IsNothingToDo && invalidDeletedRulesResult.IsNothingToDo)
            {
                return OperationResult.NothingToDo("No invalid alarm triggers found to cleanup.");
            }

            // A result counts as failed only if it neither succeeded nor was nothing-to-do. For
            // example, variables Fail and rules Ok gives Fail, while variables nothing-to-do and
            // rules Ok gives Ok.
            if (!invalidDeletedRulesResult.Success && !invalidDeletedRulesResult.IsNothingToDo
                || !invalidDeletedVariablesResult.Success && !invalidDeletedVariablesResult.IsNothingToDo)
            {
                return OperationResult.Fail("Failed to clean up all invalid alarm triggers.");
            }

            return OperationResult.Ok();
        });
    }

    public sealed class Options
    {
        public string? Source { get; set; }
    }
}
