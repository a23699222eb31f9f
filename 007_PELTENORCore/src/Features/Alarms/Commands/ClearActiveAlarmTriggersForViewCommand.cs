/*
 * Finds alarm triggers for one view that have no Clear action yet and whose alarm variable is
 * among the requested numbers, then records a Clear action for each through
 * ClearAlarmTriggersCommand. Execute validates the options, which may fill in Source, queries the
 * matching trigger ids over a read-only context, and hands them on with a reason that starts with
 * a fixed text. Variables can be cleared for any record, or only for the log-sheet record named by
 * LogSheetRecordKey.
 */
#nullable enable
using Microsoft.EntityFrameworkCore;
using PELTENOR.Data;
using PELTENOR.Data.ApplicationModels;
using PELTENOR.Logging;
using PELTENOR.Shared;
using System;
using System.Collections.Generic;
using System.Linq;

namespace PELTENOR.Core.Features.Alarms.Commands;

public sealed class ClearActiveAlarmTriggersForViewCommand
{
    private static readonly QWLogger _logger = new(typeof(ClearActiveAlarmTriggersForViewCommand), false);
    private static readonly QWLogger _timingLogger = new(typeof(ClearActiveAlarmTriggersForViewCommand), true);

    private string? _connectionString;
    private readonly string _qwApplicationFilePath;

    public ClearActiveAlarmTriggersForViewCommand(string qwApplicationFilePath)
    {
        _qwApplicationFilePath = qwApplicationFilePath;
    }

    /// <summary>
    /// Built from the application file path on first use and then cached. A blank cached value is
    /// rebuilt on the next read.
    /// </summary>
    private string ConnectionString
    {
        get
        {
            if (string.IsNullOrWhiteSpace(_connectionString))
            {
                _connectionString = QWApplicationDbContext.BuildConnectionString(_qwApplicationFilePath);
            }

            return _connectionString;
        }
    }

    private OperationResult Validate(Options options)
    {
        if (options == null)
        {
            _logger.LogError("[{name}] Options cannot be null.", nameof(Validate));
            return OperationResult.InvalidParameters("Options cannot be null.");
        }

        // The result is nothing-to-do only when both lists are null or empty. One non-empty list
        // is enough to go on.
        if ((options.VariablesToClear == null || options.VariablesToClear.Count == 0)
            && (options.VariablesToClearForRecordOnly == null || options.VariablesToClearForRecordOnly.Count == 0))
        {
            _logger.LogWarning("[{name}] No variables to clear.", nameof(Validate));
            return OperationResult.NothingToDo("No variables to clear");
        }

        // The default Source is written back into the caller's options object.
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

            Guid[] ids = FetchAllActiveAlarmTriggerIdsToClearFromView(options);

            if (ids.Length == 0)
            {
                _logger.LogInfo("[{name}] No new active alarm triggers to clear.", nameof(Execute));
                return OperationResult.NothingToDo("No new active alarm triggers to clear.");
            }

            ClearAlarmTriggersCommand clearAlarmTriggersCommand = new(_qwApplicationFilePath);

            // The stored reason is the fixed prefix followed by options.Reason. For example, a
            // Reason of "Limit restored" gives "Alarm automatically cleared. Reason: Limit
            // restored".
            return clearAlarmTriggersCommand.Execute(new()
            {
                AlarmTriggers = ids,
                Reason = "Alarm automatically cleared. Reason: " + options.Reason,
                Source = options.Source
            });
        });
    }

    private Guid[] FetchAllActiveAlarmTriggerIdsToClearFromView(Options options)
    {
        return new ExecutionTimer(_timingLogger).Using(logger =>
        {
            // A variable listed in both lists stays only in the record-only set, because Except
            // drops it from variablesToClear; Except also removes duplicates. For example,
            // VariablesToClear [1,2,3,3] with record-only [2,2] gives variablesToClear [1,3] and
            // record-only [2].
            int[] variablesToClearForRecordOnly = options.VariablesToClearForRecordOnly?.Distinct().ToArray()
                ?? [];

            int[] variablesToClear = options.VariablesToClear?.Except(variablesToClearForRecordOnly).ToArray()
                ?? [];

            if (variablesToClear.Length == 0 && variablesToClearForRecordOnly.Length == 0)
            {
                _logger.LogWarning("[{name}] No variables to target were requested. No alarms will be cleared.", nameof(FetchAllActiveAlarmTriggerIdsToClearFromView));
                return [];
            }

            using QWApplicationDbContext context = Data.QWDbContextFactory.CreateApplication(ConnectionString, readOnly: true);

            string targetViewName = options.ViewName;
            string clearAction = AlarmTriggerActionTypes.Clear.ToString();

            // A null or blank view name is matched as the empty string, so it targets triggers
            // whose ViewName is empty.
            if (string.IsNullOrWhiteSpace(targetViewName))
            {
                targetViewName = string.Empty;
            }

            var logSheetRecordKey = options.LogSheetRecordKey;

            // A trigger qualifies when it has no Clear action, belongs to the target view, and its
            // alarm variable is either in variablesToClear, or in the record-only set while
            // LogSheetRecordKey is set and equals the trigger's LogsheetRecordKey. When
            // LogSheetRecordKey is null, record-only variables match nothing.
            return context.AlarmTriggers
                .AsNoTracking()
                .Where(a => !a.AlarmTriggerActions.Any(ata => ata.Type == clearAction)
                    && a.ViewName == targetViewName
                    && (variablesToClear.Contains(a.Alarm.ApplicationVariable.VariableNo)
                        || (logSheetRecordKey != null && variablesToClearForRecordOnly.Contains(a.Alarm.ApplicationVariable.VariableNo)
                        && a.LogsheetRecordKey == logSheetRecordKey.Value)))
                .Select(at => at.Id)
                .ToArray();
        });
    }

    public sealed class Options
    {
        public string? ViewName { get; set; }
        public string? Source { get; set; }
        public string? Reason { get; set; }
        public DateTime? LogSheetRecordKey { get; set; }
        public IReadOnlyList<int>? VariablesToClear { get; set; }
        public IReadOnlyList<int>? VariablesToClearForRecordOnly { get; set; }
    }
}
