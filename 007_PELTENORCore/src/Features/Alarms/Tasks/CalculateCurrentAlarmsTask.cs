using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.Json;
using System.Threading.Tasks;
using PELTENOR.Core.Configuration.Options;
using PELTENOR.Core.Features.Alarms.Commands;
using PELTENOR.Core.Infrastructure.Messaging;
using PELTENOR.LegacyCOM.Interop.QWRep60;
using PELTENOR.Logging;
using PELTENOR.Shared;

namespace PELTENOR.Core.Features.Alarms.Tasks
{
  /// <summary>
  /// Computes rule violations for the target view first, then for the other views, then schedules
  /// notifications. Progress is saved in the queue message payload.
  /// </summary>
  public sealed class CalculateCurrentAlarmsTask
  {
    private readonly CalculateCurrentAlarmsTaskOptions _options;
    private static readonly QWLogger _timingLogger = new QWLogger(typeof(CalculateCurrentAlarmsTask), true);
    private static readonly QWLogger _logger = new QWLogger(typeof(CalculateCurrentAlarmsTask));

    /// <summary>
    /// Validate that the options are valid for execution, and that alarms are enabled in global settings.
    /// </summary>
    /// <param name="options"> The task options used to determine the execution environment. </param>
    /// <returns> Result containing validation status. </returns>
    private static OperationResult Validate(CalculateCurrentAlarmsTaskOptions options)
    {
      if (options is null)
      {
        _logger.LogError("[{name}] Options cannot be null.", nameof(Validate));
        return OperationResult.InvalidParameters("Options cannot be null.");
      }

      // Alarms disabled globally give NothingToDo, not a failure, so callers can tell "skipped"
      // apart from "broken".
      bool enableAlarms = GlobalOptions.Create().EnableAlarms;
      if (!enableAlarms)
      {
        _logger.LogInfo("[{name}] Alarms are disabled in global settings. Skipping scheduling calculation for application '{applicationFile}'",
          nameof(Schedule), options.ApplicationFilePath);

        return OperationResult.NothingToDo("Alarms are disabled in global settings");
      }

      return OperationResult.Ok("");
    }

    /// <summary>
    /// Schedules an alarm processing task using the specified options.
    /// </summary>
    /// <param name="options"> The task options used to determine the execution environment.</param>
    /// <returns>Result containing the message ID assigned to the enqueue message.</returns>
    public static OperationResult Schedule(CalculateCurrentAlarmsTaskOptions options)
    {
      var timer = new ExecutionTimer(_timingLogger, nameof(Schedule));
      return timer.Using(logger =>
      {
        var res = Validate(options);
        if (!res.Success)
        {
          return res;
        }

        // When only the other views are calculated, the message is marked done for its target view
        // before it is queued. This keeps IsAlarmsCalculationStarted from counting it as a pending
        // target-view run.
        if (options.CalculateMode == CalculateCurrentAlarmsTaskModes.OtherViewsOnly)
        {
          options.TargetViewDoneCalculating = true;
        }

        var messageQueue = new QWMessageQueue();

        // Serialize options to JSON for storage in message payload.
        string payload = JsonSerializer.Serialize(options, new JsonSerializerOptions { WriteIndented = false });

        // The result message holds the id of the queued message as a string.
        return OperationResult.Ok(messageQueue.Enqueue(options.Topic, payload).ToString());
      });
    }

    public CalculateCurrentAlarmsTask(CalculateCurrentAlarmsTaskOptions options)
    {
      _options = options ?? throw new ArgumentNullException(nameof(options));
    }

    /// <summary>
    /// Checks if an alarms calculation is already scheduled for the specified application file and view name.
    /// </summary>
    /// <param name="applicationFile"> The filepath of the application to check for pending calculations.</param>
    /// <param name="viewName"> The name of the view to check for pending calculations. Only exact matches count. </param>
    /// <returns> True if there is a pending calculation for the specified application and view, otherwise false. </returns>
    public static bool IsAlarmsCalculationStarted(string applicationFile, string viewName)
    {
      var timer = new ExecutionTimer(_timingLogger, nameof(IsAlarmsCalculationStarted));
      return timer.Using(logger =>
      {
        try
        {
          var messageQueue = new QWMessageQueue();
          // The topic string must equal CalculateCurrentAlarmsTaskOptions.Topic. The filter
          // matches on serialized payload values, so only runs whose target view is still being
          // worked on count.
          return messageQueue.IsMessageInQueue("alarms.calculate.current", new Dictionary<string, string>
          {
            { "ApplicationFilePath", applicationFile },
            { "TargetViewName", viewName },
            { "TargetViewDoneCalculating", bool.FalseString }
          });
        }
        catch (Exception ex)
        {
          _logger.LogError(
            ex,
            "[{name}] Failed to check if alarms calculation is started for application file '{applicationFile}' view '{viewName}'",
            nameof(IsAlarmsCalculationStarted),
            applicationFile,
            viewName);
          // Queue errors are logged and reported as "not started", so a caller may schedule a
          // duplicate run rather than skip one.
          return false;
        }
      });
    }

    /// <summary>
    /// Checks if an alarms calculation is already scheduled for the specified application file.
    /// </summary>
    /// <param name="applicationFile"> The filepath of the application to check for pending calculations.</param>
    /// <returns> True if there is a pending calculation for the specified application, otherwise false. </returns>
    public static bool IsAnyAlarmsCalculationStarted(string applicationFile)
    {
      var timer = new ExecutionTimer(_timingLogger, nameof(IsAnyAlarmsCalculationStarted));
      return timer.Using(logger =>
      {
        try
        {
          var messageQueue = new QWMessageQueue();
          // Matches any calculation run for the file, whatever its view or progress.
          return messageQueue.IsMessageInQueue("alarms.calculate.current", new Dictionary<string, string>
          {
            { "ApplicationFilePath", applicationFile }
          });
        }
        catch (Exception ex)
        {
          _logger.LogError(
            ex,
            "[{name}] Failed to check if alarms calculation is started for application file '{applicationFile}'",
            nameof(IsAnyAlarmsCalculationStarted),
            applicationFile);
          return false;
        }
      });
    }

    /// <summary>
    /// Executes the alarm processing for the specified application and relevant views.
    /// </summary>
    /// <returns> A completed task. </returns>
    public Task Execute()
    {
      var timer = new ExecutionTimer(_timingLogger, nameof(Execute));
      return timer.Using(logger =>
      {
        // Check global settings for alarms before executing commands.
        bool enableAlarms = GlobalOptions.Create().EnableAlarms;
        if (!enableAlarms)
        {
          _logger.LogWarning("[{name}] Alarms are disabled in global settings. Skipping calculation for application '{applicationFile}'",
            nameof(Execute), _options.ApplicationFilePath);
          return Task.CompletedTask;
        }

        // Validate parameters.
        if (!File.Exists(_options.ApplicationFilePath))
        {
          _logger.LogWarning("[{name}] Application file '{application}' does not exist. Skipping alarm calculation.",
            nameof(Execute), _options.ApplicationFilePath);
          return Task.CompletedTask;
        }

        _logger.LogInfo("[{name}] Calculating alarms for application '{application}'",
          nameof(Execute), _options.ApplicationFilePath);

        // Cleanup triggers with variables that no longer exist.
        CleanupInvalidAlarmTriggers();

        // Calculate rule violations for the active view first.
        DoCalculateCurrentRuleViolations();

        // Trigger pending notifications.
        TriggerPendingNotifications();

        return Task.CompletedTask;
      });
    }

    /// <summary>
    /// Runs before the calculation so that stale triggers for removed variables are not calculated
    /// or notified.
    /// </summary>
    private void CleanupInvalidAlarmTriggers()
    {
      var nuke = new CleanupInvalidAlarmTriggersCommand(_options.ApplicationFilePath);
      nuke.Execute(new CleanupInvalidAlarmTriggersCommand.Options { Source = _options.Source });
    }

    private void TriggerPendingNotifications()
    {
      // Notifications are scheduled as a separate queued task, not sent within this run.
      SendAlarmsNotificationTask.Schedule(_options.ApplicationFilePath, _options.Source);
    }

    private void DoCalculateCurrentRuleViolations()
    {
      var timer = new ExecutionTimer(_timingLogger, nameof(DoCalculateCurrentRuleViolations));
      timer.Using(logger =>
      {
        // The view name is lowercased, and an empty name means the base dataset. The set of views
        // ignores case, so the lowercased name still matches.
        string calculationView = _options.TargetViewName?.ToLower() ?? string.Empty;
        var viewRuleCalculator = new CalculateAlarmsForViewCommand(_options.ApplicationFilePath);
        _logger.LogInfo(
          "[{name}] Starting calculation of current rule violations for application '{applicationFile}' with target view '{targetView}', calculation run Id: {calculationId}",
          nameof(DoCalculateCurrentRuleViolations),
          _options.ApplicationFilePath,
          calculationView,
          _options.CalculationRunId);

        HashSet<string> allViews;
        var targetViewVariables = new List<int>();
        using (var repo = new QWRepositoryWrapper())
        {
          repo.Initialize(_options.ApplicationFilePath);
          // allViews ends up as every view except the target. It gets an empty entry for the base
          // dataset when a named view is the target.
          allViews = new HashSet<string>(repo.GetApplicationViews(), StringComparer.OrdinalIgnoreCase);

          if (string.IsNullOrWhiteSpace(calculationView))
          {
            repo.LoadBaseDataset();
          }
          else
          {
            repo.LoadView(calculationView);
            allViews.Add(string.Empty); // Add empty string for base dataset.
            if (!allViews.Contains(calculationView))
            {
              _logger.LogWarning(
                "[{name}] Target view '{viewName}' does not exist in application '{applicationFile}'. Skipping processing.",
                nameof(DoCalculateCurrentRuleViolations),
                _options.TargetViewName,
                _options.ApplicationFilePath);
              return;
            }

            allViews.Remove(calculationView);
          }

          // Variable numbers of the loaded view, narrowed to the requested variables if given.
          // Other views are limited to these.
          targetViewVariables.AddRange(repo.GetRawViewVariables().Select(variable => variable.ApplicationVariableNo));
          if (_options.TargetViewVariables is not null)
          {
            targetViewVariables = targetViewVariables.Intersect(_options.TargetViewVariables).ToList();
          }
        }

        // Process the active view.
        if (_options.CalculateMode != CalculateCurrentAlarmsTaskModes.OtherViewsOnly)
        {
          // The target view gets the requested variable list as-is, while other views get the list
          // intersected with the variables that exist.
          OperationResult res = viewRuleCalculator.Execute(new CalculateAlarmsForViewCommand.Options
          {
            CalculationRunId = _options.CalculationRunId,
            CalculationViewName = calculationView,
            TargetViewName = calculationView,
            Source = _options.Source,
            Reason = _options.Reason,
            LogSheetRecordKey = _options.LogSheetRecordKey,
            TargetViewVariables = _options.TargetViewVariables,
            SourceRepository = null
          });
          // A failed target view is logged only; processing goes on to update the message and to
          // the other views.
          if (!res.Success)
          {
            _logger.LogError(
              "[{name}] Failure in target view calculation for application '{applicationFile}', message '{message}'.",
              nameof(DoCalculateCurrentRuleViolations),
              _options.ApplicationFilePath,
              res.Message);
          }
        }

        // Target view is done, update MQ message to avoid multiple processing of the same active view in different nodes.
        _options.TargetViewDoneCalculating = true;
        // Saving TargetViewDoneCalculating back into the queued payload lets
        // IsAlarmsCalculationStarted stop reporting this target view as pending while the other
        // views are still running.
        string payload = JsonSerializer.Serialize(_options, new JsonSerializerOptions { WriteIndented = false });
        var messageQueue = new QWMessageQueue();
        messageQueue.UpdatePayload(_options.MessageId, payload);

        // TargetViewOnly ends here, after the payload has been updated.
        if (_options.CalculateMode == CalculateCurrentAlarmsTaskModes.TargetViewOnly)
        {
          return;
        }

        // Process other views not displayed.
        foreach (string? view in allViews)
        {
          OperationResult res = viewRuleCalculator.Execute(new CalculateAlarmsForViewCommand.Options
          {
            CalculationRunId = _options.CalculationRunId,
            CalculationViewName = view,
            TargetViewName = calculationView,
            Source = _options.Source,
            Reason = _options.Reason,
            LogSheetRecordKey = _options.LogSheetRecordKey,
            TargetViewVariables = targetViewVariables,
            SourceRepository = null
          });

          if (res.Success)
          {
            continue;
          }

          // These two failure codes are expected skips and are logged as info. Any other failure
          // is logged as an error, and the loop goes on.
          switch (res.FailureCode)
          {
            case "ViewHasPromptFiltersOrIsSummarized":
              _logger.LogInfo(
                "[{name}] View '{viewName}' not calculated for application '{applicationFile}' because it has prompt filters or is summarized.",
                nameof(DoCalculateCurrentRuleViolations),
                view,
                _options.ApplicationFilePath);
              break;
            case "LogSheetRecordKeyNotFound":
              _logger.LogInfo(
                "[{name}] View '{viewName}' not calculated for application '{applicationFile}' because the log sheet record key was not found.",
                nameof(DoCalculateCurrentRuleViolations),
                view,
                _options.ApplicationFilePath);
              break;
            default:
              _logger.LogError(
                "[{name}] Failure in view '{viewName}' calculation for application '{applicationFile}', message: '{message}'.",
                nameof(DoCalculateCurrentRuleViolations),
                view,
                _options.ApplicationFilePath,
                res.Message);
              break;
          }
        }
      });
    }
  }
}
