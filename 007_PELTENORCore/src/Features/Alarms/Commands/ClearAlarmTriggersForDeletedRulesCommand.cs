/*
 * Clears open alarm triggers whose rule no longer applies, in two passes that both hand their ids
 * to one shared ClearAlarmTriggersCommand, which also supplies the application file path and
 * connection string. The first pass compares each uncleared trigger's alarm rule name with the
 * rule names in the configured rules file. The second pass builds a set of (view, variable number,
 * rule) keys from the application file and its view files, and keeps the triggers that have no
 * matching key. Both passes leave out triggers that already have a Clear action. The caller gets
 * the result of the last clear that ran, or NothingToDo if neither pass found ids.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Microsoft.EntityFrameworkCore;

using PELTENOR.Core.Configuration.Options;
using PELTENOR.Core.Infrastructure.Domain;
using PELTENOR.Data;
using PELTENOR.Data.ApplicationModels;
using PELTENOR.LegacyCOM.Interop.QWAccess60;
using PELTENOR.Logging;
using PELTENOR.Shared;

namespace PELTENOR.Core.Features.Alarms.Commands
{
    public sealed class ClearAlarmTriggersForDeletedRulesCommand
    {
        private readonly ClearAlarmTriggersCommand _clearAlarmTriggersCommand;

        /// <summary>
        /// Reuses a command the caller already has, so both objects share its connection string and
        /// application file path.
        /// </summary>
        public ClearAlarmTriggersForDeletedRulesCommand(ClearAlarmTriggersCommand clearAlarmTriggersCommand)
        {
            _clearAlarmTriggersCommand = clearAlarmTriggersCommand ?? throw new ArgumentNullException(nameof(clearAlarmTriggersCommand));
        }

        /// <summary>
        /// Builds its own clear command from the path; the rest of this class reads the path and
        /// the connection string from that command.
        /// </summary>
        public ClearAlarmTriggersForDeletedRulesCommand(string qwApplicationFilePath)
        {
            _clearAlarmTriggersCommand = new ClearAlarmTriggersCommand(qwApplicationFilePath);
        }

        private ClearAlarmTriggersCommand ClearAlarmTriggersCommand => _clearAlarmTriggersCommand;

        private string ConnectionString => _clearAlarmTriggersCommand.ConnectionString;

        /// <summary>
        /// Null options are rejected as invalid parameters. A blank Source is filled in with the
        /// qualified user name on the caller's own Options object, so every clear action below is
        /// given a source.
        /// </summary>
        private OperationResult Validate(Options options)
        {
            if (options == null)
            {
                _logger.LogError("[{name}] Options cannot be null.", nameof(Validate));
                return OperationResult.InvalidParameters("Options cannot be null.");
            }

            if (string.IsNullOrWhiteSpace(options.Source))
            {
                options.Source = SecurityUtils.GetQualifiedUserName();
            }

            return OperationResult.Ok();
        }

        private static readonly QWLogger _logger = new(typeof(ClearAlarmTriggersForDeletedRulesCommand), false);
        private static readonly QWLogger _timingLogger = new(typeof(ClearAlarmTriggersForDeletedRulesCommand), true);

        public OperationResult Execute(Options options)
        {
            return new ExecutionTimer(_timingLogger, nameof(Execute)).Using((logger) =>
            {
                OperationResult result = Validate(options);

                if (!result.Success) return result;

                // Default when neither pass finds ids. Each pass that calls the clear command
                // overwrites it. If the first pass clears and the second finds nothing, the first
                // pass's result is returned; if both run, only the second's is.
                result = OperationResult.NothingToDo("No alarm triggers to clear.");
           
                Guid[] alarmTriggersIdForDeletedRules = FetchAllAlarmTriggerIdsAssociatedToDeletedRules();
                if (alarmTriggersIdForDeletedRules.Length > 0)
                {
                    result = ClearAlarmTriggersCommand.Execute(new ClearAlarmTriggersCommand.Options
                    {
                        AlarmTriggers = alarmTriggersIdForDeletedRules,
                        Reason = "Alarm automatically cleared. Reason: Deleted rule.",
                        Source = options.Source,
                    });

                    // NothingToDo from the clear command is not logged as an error. Other failures
                    // are logged, but they do not stop the second pass.
                    if (!result.Success && !result.IsNothingToDo)
                    {
                        _logger.LogError("[{name}] Failed to clear alarm triggers for deleted rules: {message}", nameof(Execute), result.Message);
                    }
                }
                else
                {
                    _logger.LogInfo("[{name}] No alarm triggers to clear for deleted rules.", nameof(Execute));
                }

                // The second pass reuses the same variable to hold the ids of triggers for
                // disabled variable rules.
                alarmTriggersIdForDeletedRules = FetchAllAlarmTriggersIdAssociatedToDisabledVariableRules();
                if (alarmTriggersIdForDeletedRules.Length > 0)
                {
                    result = ClearAlarmTriggersCommand.Execute(new ClearAlarmTriggersCommand.Options
                    {
                        AlarmTriggers = alarmTriggersIdForDeletedRules,
                        Reason = "Alarm automatically cleared. Reason: Disabled variable rule.",
                        Source = options.Source,
                    });

                    if (!result.Success && !result.IsNothingToDo)
                    {
                        _logger.LogError("[{name}] Failed to clear alarm triggers for disabled variable rules: {message}", nameof(Execute), result.Message);
                    }
                }
                else
                {
                    _logger.LogInfo("[{name}] No alarm triggers to clear for disabled variable rules.", nameof(Execute));
                }

                return result;
            });
        }

        public sealed class Options
        {
            public string Source { get; set; }
        }

        /// <summary>
        /// Normalizes a key so that null, blank and padded names compare equal: (null, 4, " High ")
        /// becomes ("", 4, "High"). Application-level rules are keyed with a null view name, so
        /// they only match triggers whose ViewName is empty or blank.
        /// </summary>
        private static (string ViewName, int VariableNo, string RuleName) MakeAlarmTriggerKey(string? viewName, int variableNo, string? ruleName)
        {
            string normalizedViewName = string.IsNullOrWhiteSpace(viewName) ? string.Empty : viewName.Trim();
            string normalizedRuleName = string.IsNullOrWhiteSpace(ruleName) ? string.Empty : ruleName.Trim();

            return (normalizedViewName, variableNo, normalizedRuleName);
        }

        /// <summary>
        /// Matches keys on an exact variable number and case-insensitive view and rule names, so
        /// ("Main", 3, "HIGH") equals ("main", 3, "high"). The hash uses the same case-insensitive
        /// string hashing, so equal keys land in the same bucket, and it maps null to empty as
        /// MakeAlarmTriggerKey does.
        /// </summary>
        private sealed class AlarmTriggerTupleComparer : IEqualityComparer<(string ViewName, int VariableNo, string RuleName)>
        {
            public bool Equals((string ViewName, int VariableNo, string RuleName) x, (string ViewName, int VariableNo, string RuleName) y)
            {
                return x.VariableNo == y.VariableNo &&
                       StringComparer.OrdinalIgnoreCase.Equals(x.ViewName, y.ViewName) &&
                       StringComparer.OrdinalIgnoreCase.Equals(x.RuleName, y.RuleName);
            }

            public int GetHashCode((string ViewName, int VariableNo, string RuleName) obj)
            {
                return HashCode.Combine(
                    obj.VariableNo,
                    StringComparer.OrdinalIgnoreCase.GetHashCode(obj.ViewName ?? string.Empty),
                    StringComparer.OrdinalIgnoreCase.GetHashCode(obj.RuleName ?? string.Empty));
            }
        }

        /// <summary>
        /// Fetch all alarm trigger ids for alarm associated to variable rules that are not defined in the TFile or QView files.
        /// </summary>
        /// <returns>A set of alarm triggers id.</returns>
        private Guid[] FetchAllAlarmTriggersIdAssociatedToDisabledVariableRules()
        {
            return new ExecutionTimer(_timingLogger, nameof(FetchAllAlarmTriggersIdAssociatedToDisabledVariableRules)).Using((logger) =>
            {
                // The application file supplies both the application-level rules for each variable
                // and the list of views scanned below.
                QWTFileInfo qwTFileInfo = QWTFileInfo.Load(ClearAlarmTriggersCommand.ApplicationFilePath, true);

                // Holds the keys of every rule that is still defined; any uncleared trigger whose
                // key is missing from it is returned for clearing.
                var allowedRulesForVariables = new HashSet<(string ViewName, int VariableNo, string RuleName)>(new AlarmTriggerTupleComparer());

                // Variable rules
                IReadOnlyDictionary<int, IReadOnlyList<string>> rulesForAllFields = QWFileParser.GetRulesForAllFields(qwTFileInfo.Sections);
                foreach (var item in rulesForAllFields)
                {
                    foreach (string ruleName in item.Value)
                    {
                        if (!string.IsNullOrWhiteSpace(ruleName))
                        {
                            // These keys get an empty view name, so a trigger raised from a named
                            // view survives only if that view adds its own key below.
                            allowedRulesForVariables.Add(MakeAlarmTriggerKey(null, item.Key, ruleName));
                        }
                    }
                }

                // View Variable rules
                foreach (QWViewInfo viewInfo in qwTFileInfo.Views)
                {
                    QWViewFileInfo qwQViewFileInfo = QWViewFileInfo.Load(viewInfo.FilePath, true);
                    // Skipped views add no keys, so uncleared triggers tied to rules of those
                    // views end up in the result and are cleared.
                    if (qwQViewFileInfo.IsSummarized && !qwQViewFileInfo.SummarizedCalculateAlarms)
                    {
                        continue; // This summarized view is not calculating any alarms.
                    }

                    if (qwQViewFileInfo.HasPromptFilters)
                    {
                        continue; // This view has one or more prompt filters, thus not supported in alarms.
                    }

                    IReadOnlyDictionary<int, IReadOnlyList<string>> viewRulesForAllFields = QWFileParser.GetRulesForAllFields(qwQViewFileInfo.Sections);
                    foreach (var item in viewRulesForAllFields)
                    {
                        foreach (string ruleName in item.Value)
                        {
                            if (!string.IsNullOrWhiteSpace(ruleName))
                            {
                                allowedRulesForVariables.Add(MakeAlarmTriggerKey(viewInfo.Name, item.Key, ruleName));
                            }
                        }
                    }
                }

                using (QWApplicationDbContext context = Data.QWDbContextFactory.CreateApplication(ConnectionString, true, true))
                {
                    string clearAction = AlarmTriggerActionTypes.Clear.ToString();

                    // Everything before AsEnumerable is translated to SQL. The key lookup after it
                    // runs in memory, because the custom comparer and MakeAlarmTriggerKey cannot
                    // be translated.
                    var query = context.AlarmTriggers
                        // Ignore alarm triggers that are already cleared, since we want to keep the history of alarms and their triggers.
                        .Where(at => !at.AlarmTriggerActions.Any(ata => ata.Type == clearAction))
                        .Select(at => new
                        {
                            Id = at.Id,
                            VariableNo = at.Alarm.ApplicationVariable.VariableNo,
                            ViewName = at.ViewName,
                            RuleName = at.Alarm.RuleName
                        })
                        .AsEnumerable();

                    // With no rules found anywhere, no trigger can match a key, so every uncleared
                    // trigger is returned.
                    if (allowedRulesForVariables.Count == 0)
                    {
                        return query.Select(x => x.Id).ToArray();
                    }
                    else
                    {
                        return query
                            .Where(x => !allowedRulesForVariables.Contains(MakeAlarmTriggerKey(x.ViewName, x.VariableNo, x.RuleName)))
                            .Select(x => x.Id)
                            .ToArray();
                    }
                }
            });
        }

        /// <summary>
        /// Fetch all alarm trigger ids for alarm associated to rules that are not defined in the rules file.
        /// </summary>
        /// <returns>A set of alarm triggers id.</returns>
        private Guid[] FetchAllAlarmTriggerIdsAssociatedToDeletedRules()
        {
            return new ExecutionTimer(_timingLogger, nameof(FetchAllAlarmTriggerIdsAssociatedToDeletedRules)).Using((logger) =>
            {
                // Rule names for this pass come from the rules file named in the shared
                // configuration, not from the application file.
                SharedConfigOptions sharedConfigOptions = SharedConfigOptions.Create();
                QWRulesFileInfo qwRulesFileInfo = QWRulesFileInfo.Load(sharedConfigOptions.System.RulesFile);
                // If the rules file did not load, an empty array is returned, so the first pass
                // clears nothing rather than treating every rule as deleted.
                if (!qwRulesFileInfo.LoadedFromFile)
                {
                    _logger.LogError($"[{nameof(FetchAllAlarmTriggerIdsAssociatedToDeletedRules)}] Failed to load rules file from path '{sharedConfigOptions.System.RulesFile}'.");
                    return Array.Empty<Guid>();
                }

                // A null list of names becomes an empty array, which makes every uncleared trigger
                // match the filter below.
                string[] rules = qwRulesFileInfo.GetRuleNames()?.ToArray() ?? Array.Empty<string>();

                using (QWApplicationDbContext context = Data.QWDbContextFactory.CreateApplication(ConnectionString, true, true))
                {
                    string clearAction = AlarmTriggerActionTypes.Clear.ToString();

                    // Don't fetch any alarm triggers that are already cleared, since we want to keep the history of alarms and their triggers.
                    IQueryable<Guid> query = context.AlarmTriggers
                        .Where(at => !rules.Contains(at.Alarm.RuleName) && !at.AlarmTriggerActions.Any(ata => ata.Type == clearAction))
                        .Select(at => at.Id);

                    // The query runs here, with rules.Contains sent to the database as an IN list.
                    // With rules {A, B}, an uncleared trigger of an alarm whose RuleName is C is
                    // returned.
                    return query.ToArray();
                }
            });
        }
    }
}
