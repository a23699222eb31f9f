/*
 * Recalculates alarms for a single record of an application view and stores the results as alarm
 * triggers. Execute reuses the caller's repository when it already shows the requested view and is
 * usable; otherwise it loads a fresh one and disposes it afterwards. From the chosen record it
 * collects the variables that have values, drops those whose value equals the last value of a
 * still-active trigger, and keeps one rule violation per view and variable by rule position. It
 * then clears active triggers through ClearActiveAlarmTriggersForViewCommand before creating new
 * triggers, with their actions and limits, under alarms keyed by the run id. Per-instance caches
 * avoid repeated lookups of variable ids, acknowledgement flags and alarms.
 */
using Microsoft.EntityFrameworkCore;
using PELTENOR.Core.Configuration.Options;
using PELTENOR.Core.Data;
using PELTENOR.Data;
using PELTENOR.Data.ApplicationModels;
using PELTENOR.Data.Models;
using PELTENOR.Data.Utils;
using PELTENOR.LegacyCOM.Interop;
using PELTENOR.LegacyCOM.Interop.QWAccess60;
using PELTENOR.LegacyCOM.Interop.QWRep60;
using PELTENOR.Logging;
using PELTENOR.Shared;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace PELTENOR.Core.Features.Alarms.Commands
{
    /// <summary>
    /// The dictionaries below are never cleared, so reusing one instance for several Execute calls
    /// keeps variable ids, acknowledgement flags and alarms found in earlier calls.
    /// </summary>
    public sealed class CalculateAlarmsForViewCommand
    {
        /// <summary>
        /// Inputs for one calculation. Validate changes this object in place, filling null view
        /// names with empty strings and a blank Source with the current user name.
        /// </summary>
        public sealed class Options
        {
            /// <summary>
            /// Each new Options gets its own run id, and the copy constructor carries it over.
            /// Alarms are looked up and created per (run id, variable, rule), so every trigger made
            /// under one run id shares those alarms.
            /// </summary>
            public Guid CalculationRunId { get; set; } = Uuid.NewUuidV7();

            public Options()
            {

            }

            /// <summary>
            /// Shallow copy: TargetViewVariables and SourceRepository refer to the same list and
            /// repository as the source object.
            /// </summary>
            public Options(Options source)
            {
                CalculationViewName = source.CalculationViewName;
                LogSheetRecordKey = source.LogSheetRecordKey;
                TargetViewName = source.TargetViewName;
                Source = source.Source;
                Reason = source.Reason;
                CalculationRunId = source.CalculationRunId;
                TargetViewVariables = source.TargetViewVariables;
                SourceRepository = source.SourceRepository;
            }

            public string? CalculationViewName { get; set; }
            /// <summary>
            /// When null, the calculation works on the record at position 0, which
            /// GetTargetVariablesWithValuesForRecord turns into RecordCount. When set, it must
            /// match a record in the loaded view, or the calculation fails.
            /// </summary>
            public DateTime? LogSheetRecordKey { get; set; }
            public string? TargetViewName { get; set; }
            public string? Source { get; set; }
            public string? Reason { get; set; }
            /// <summary>
            /// Null means no filter. A non-null empty list removes every variable, so nothing is
            /// cleared or created.
            /// </summary>
            public IReadOnlyList<int>? TargetViewVariables { get; set; }
            /// <summary>
            /// Reused only when it already shows CalculationViewName and is not a summarized view
            /// that calculates alarms. This class never disposes a repository supplied here.
            /// </summary>
            public QWRepositoryWrapper? SourceRepository { get; set; }
        }

        /// <summary>
        /// Message logger. The second logger is used only by ExecutionTimer for timing output.
        /// </summary>
        private static readonly QWLogger _logger = new QWLogger(typeof(CalculateAlarmsForViewCommand), logTiming: false);
        private static readonly QWLogger _timingLogger = new QWLogger(typeof(CalculateAlarmsForViewCommand), logTiming: true);

        /// <summary>
        /// Filled lazily by ConnectionString from the application file path.
        /// </summary>
        private string? _connectionString;
        private readonly string _qwApplicationFilePath;
        private readonly AlarmQuery _alarmQuery;
        private readonly RulesQuery _rulesQuery;
        /// <summary>
        /// Maps a variable number to its ApplicationVariable id, once that id is found or created.
        /// </summary>
        private readonly Dictionary<int, Guid> _variableIdCache = [];
        /// <summary>
        /// Keyed by rule name with ordinal, case-sensitive comparison, so "R1" and "r1" are looked
        /// up separately.
        /// </summary>
        private readonly Dictionary<string, bool> _ruleRequireAcknowledgementCache = new(StringComparer.Ordinal);
        /// <summary>
        /// Key is (CalculationRunId, ApplicationVariableId, RuleName), the same three columns
        /// GetOrCreateAlarmForCalculationRunId filters on.
        /// </summary>
        private readonly Dictionary<(Guid, Guid, string), Alarm> _alarmCache = [];
        private QWTFileInfo? _applicationFileInfo;
        /// <summary>
        /// Loaded from the application file on first access. The first trigger action built in a
        /// call causes that load, and its Version is stamped on every action.
        /// </summary>
        private QWTFileInfo ApplicationFileInfo
        {
            get
            {
                _applicationFileInfo ??= QWTFileInfo.Load(_qwApplicationFilePath);
                return _applicationFileInfo;
            }
        }
        /// <summary>
        /// Built again whenever the field is null or whitespace. A non-blank value is then reused
        /// for every context this instance opens.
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

        /// <summary>
        /// Only stores the path and creates the helper query objects. Database and file access
        /// waits until the first query.
        /// </summary>
        public CalculateAlarmsForViewCommand(string qwApplicationFilePath)
        {
            _qwApplicationFilePath = qwApplicationFilePath;
            _alarmQuery = new AlarmQuery(qwApplicationFilePath);
            _rulesQuery = new RulesQuery();
        }

        /// <summary>
        /// The only failure is null options, which gives InvalidParameters. All other input is
        /// normalized and accepted.
        /// </summary>
        private OperationResult Validate(Options? options)
        {
            if (options == null)
            {
                _logger.LogError("[{name}] Calculation options cannot be null.", nameof(Validate));
                return OperationResult.InvalidParameters(
                    "Calculation options cannot be null.");
            }

            // TargetViewName must not be null, because CreateAlarmsFromRuleViolations calls Equals
            // on it.
            options.CalculationViewName ??= string.Empty;
            options.TargetViewName ??= string.Empty;

            if (string.IsNullOrWhiteSpace(options.Source))
            {
                options.Source = SecurityUtils.GetQualifiedUserName();
            }

            return OperationResult.Ok("");
        }

        /// <summary>
        /// Returns the run id as the success message, or a failure result. Exceptions raised during
        /// the calculation are turned into a "CalculationFailed" result instead of being thrown.
        /// </summary>
        public OperationResult Execute(Options options)
        {
            var timer = new ExecutionTimer(_timingLogger, nameof(Execute));
            return timer.Using(timer =>
            {
                var validationResult = Validate(options);
                if (!validationResult.Success)
                {
                    return validationResult;
                }

                // Set only when this method creates the repository, so the finally block never
                // disposes one the caller owns.
                var disposeRepository = false;
                var viewName = options.SourceRepository?.CurrentViewName ?? string.Empty;
                var calculationRepository = options.SourceRepository;
                try
                {
                    // A new repository is loaded when none was given, when the given one shows a
                    // summarized view that calculates alarms (the sum-by is removed only in the
                    // load path), or when its view differs from CalculationViewName, ignoring
                    // case. Example: a repository on "Daily" is reused for a request for "daily".
                    // A repository on the base dataset is reused for an empty view name.
                    if (calculationRepository == null
                        || (calculationRepository.CurrentViewIsSummarized
                            && calculationRepository.SummarizedViewCalculatesAlarms)
                        || !viewName.Equals(options.CalculationViewName, StringComparison.OrdinalIgnoreCase))
                    {
                        disposeRepository = true;
                        calculationRepository = new QWRepositoryWrapper();
                        var loadResult = InitializeAndLoadRepositoryForCalculation(calculationRepository, options);
                        if (!loadResult.Success)
                        {
                            return loadResult;
                        }
                    }

                    // Checked on both reused and newly loaded repositories. Either condition stops
                    // the run before any alarm is cleared or created.
                    if (calculationRepository.CurrentViewHasPromptFilters ||
                        calculationRepository.CurrentViewIsSummarized)
                    {
                        _logger.LogInfo("[{name}] View '{view}' has prompt filters or is summarized, cannot calculate alarms.",
                            nameof(Execute), options.CalculationViewName);
                        return OperationResult.Fail($"View '{options.CalculationViewName}' has prompt filters or is summarized, cannot calculate alarms.",
                            "ViewHasPromptFiltersOrIsSummarized");
                    }

                    // A reused repository may still be unloaded. Refresh is called only in that
                    // case, so data that is already loaded is not reloaded.
                    if (!calculationRepository.IsDataLoaded)
                    {
                        _logger.LogDebug("[{name}] Data is not loaded for view '{view}', refreshing data.",
                            nameof(Execute), options.CalculationViewName);
                        calculationRepository.Refresh();
                    }

                    return RecalculateAlarmsForImpactedRecords(options, calculationRepository);
                }
                catch (Exception ex)
                {
                    // The exception type and message go into the result text, so callers receive
                    // details without the exception being thrown.
                    _logger.LogError(ex, "[{name}] Failed to calculate alarms for view.",
                        nameof(Execute));
                    return OperationResult.Fail($"Failed to calculate alarms for view: ({ex.GetType()}) {ex.Message}",
                        "CalculationFailed");
                }
                finally
                {
                    // Runs on every return path, including failed loads and caught exceptions.
                    if (disposeRepository)
                    {
                        calculationRepository?.Dispose();
                    }
                }
            });
        }

        /// <summary>
        /// The success message is the run id. The message from RecalculateAlarmsForRecord, which is
        /// the record position, is dropped.
        /// </summary>
        private OperationResult RecalculateAlarmsForImpactedRecords(Options options,
            QWRepositoryWrapper sourceRepository)
        {
            // A map from rule position to rule identifier. SelectHighestPriorityRuleViolations
            // inverts it to rank violations.
            var rulesIdentifiers = sourceRepository.GetRuleIdentifiersWithPosition();
            // The copy is made after Validate has normalized options, so it carries the filled
            // names, Source and the same run id that is returned below.
            var result = RecalculateAlarmsForRecord(new Options(options), sourceRepository, rulesIdentifiers);
            if (!result.Success)
            {
                return result;
            }

            return OperationResult.Ok(options.CalculationRunId.ToString());
        }

        private OperationResult RecalculateAlarmsForRecord(Options options, QWRepositoryWrapper sourceRepository,
            IReadOnlyDictionary<int, string> rulesIdentifiers)
        {
            // Stays 0 when no record key is given. GetTargetVariablesWithValuesForRecord maps 0 to
            // RecordCount, but GetCalculatedRuleViolations receives the 0 unchanged.
            var positionToCalculate = 0;
            if (options.LogSheetRecordKey != null)
            {
                // A key that is not found fails with "LogSheetRecordKeyNotFound", and nothing is
                // cleared.
                if (!sourceRepository.TryFindRecordPositionByDateTimeSorted((DateTime)options.LogSheetRecordKey, out positionToCalculate))
                {
                    _logger.LogInfo("[{name}] Logsheet record '{logsheetRecordKey}' not found in view '{view}', cannot calculate alarms.",
                        nameof(RecalculateAlarmsForRecord), options.LogSheetRecordKey, options.CalculationViewName);
                    return OperationResult.Fail($"Logsheet record '{options.LogSheetRecordKey}' not found in view '{options.CalculationViewName}', cannot calculate alarms.",
                        "LogSheetRecordKeyNotFound");
                }
            }

            var variablesToCalculate = GetTargetVariablesWithValuesForRecord(sourceRepository, positionToCalculate);
            if (options.TargetViewVariables != null)
            {
                var targetViewVariables = new HashSet<int>(options.TargetViewVariables);
                // Keeps the order of variablesToCalculate and drops any requested numbers that
                // have no value. Example: computed [3, 5, 8] and requested [8, 3, 9] give [3, 8].
                variablesToCalculate = [.. variablesToCalculate.Where(targetViewVariables.Contains)];
            }

            // Returning here skips both clearing and creation, so existing active triggers stay
            // untouched.
            if (variablesToCalculate.Count < 1)
            {
                _logger.LogInfo("[{name}] No variables with values found for view '{view}', no alarms to create.",
                    nameof(RecalculateAlarmsForRecord), options.CalculationViewName);
                return OperationResult.Ok(positionToCalculate.ToString());
            }

            var ruleViolations = sourceRepository.GetCalculatedRuleViolations(positionToCalculate);
            var filteredViolations = SelectHighestPriorityRuleViolations(ruleViolations, rulesIdentifiers, variablesToCalculate);
            // Filled only when a record key is given. Example: variables [3, 5, 8] with a
            // violation on 5 give [3, 8]. Without a key the list is empty.
            var variablesWithoutRuleViolations = options.LogSheetRecordKey != null
                ? [.. variablesToCalculate.Except(filteredViolations.Select(v => v.VariableNo))]
                : new List<int>();

            // Clearing runs before creation. CreateAlarmsFromRuleViolations reads the
            // active-trigger keys afterwards, so it sees only what the clear command left active.
            ClearActiveAlarmsForCalculatedView(options, variablesToCalculate, variablesWithoutRuleViolations);
            CreateAlarmsFromRuleViolations(options, filteredViolations);

            return OperationResult.Ok(positionToCalculate.ToString());
        }

        /// <summary>
        /// Fails only when a named view does not exist. An empty name loads the base dataset.
        /// </summary>
        private OperationResult InitializeAndLoadRepositoryForCalculation(QWRepositoryWrapper sourceRepository, Options options)
        {
            sourceRepository.Initialize(_qwApplicationFilePath);
            if (string.IsNullOrWhiteSpace(options.CalculationViewName))
            {
                sourceRepository.LoadBaseDataset();
            }
            else
            {
                if (!sourceRepository.ViewExists(options.CalculationViewName))
                {
                    _logger.LogError("[{name}] View '{view}' does not exist in application.",
                        nameof(Execute), options.CalculationViewName);
                    return OperationResult.Fail($"View '{options.CalculationViewName}' does not exist in application.",
                        "ViewDoesNotExist");
                }

                // If the view is summarized and calculates alarms, RemoveSumBy is called. Execute
                // then no longer rejects it for being summarized, as long as the repository then
                // reports that it is not summarized.
                sourceRepository.LoadView(options.CalculationViewName);
                if (sourceRepository.CurrentViewIsSummarized
                    && sourceRepository.SummarizedViewCalculatesAlarms)
                {
                    _logger.LogInfo("[{name}] View '{view}' is summarized and configured to calculate alarms; removing summarization to calculate alarms on non-summarized data.",
                        nameof(Execute), options.CalculationViewName);
                    sourceRepository.RemoveSumBy();
                }
            }

            return OperationResult.Ok("");
        }

        /// <summary>
        /// Returns variable numbers that appear in the view as non-statistic columns (Statistic ==
        /// 0) and have a non-blank value in the record, minus those whose value repeats an active
        /// trigger's last value.
        /// </summary>
        private IReadOnlyList<int> GetTargetVariablesWithValuesForRecord(QWRepositoryWrapper repository, int recordIndex = 0)
        {
            _logger.LogDebug("[{name}] Retrieving variables with values for view '{view}', record index '{recordIndex}'.",
                nameof(GetTargetVariablesWithValuesForRecord), repository.CurrentViewName, recordIndex);
            // A recordIndex of 0 is read as the record at position RecordCount.
            if (recordIndex == 0)
            {
                recordIndex = repository.RecordCount;
            }
            var currentRecord = repository.GetRecordAtPositionByApplicationVariableNo(recordIndex);
            // Null, empty and whitespace-only values count as having no value.
            var variableNosWithValues = new HashSet<int>(
                currentRecord.Where(kvp => !string.IsNullOrWhiteSpace(kvp.Value)).Select(kvp => kvp.Key));

            var targetVariables = repository.GetRawViewVariables()
                .Where(viewVar => viewVar.Statistic == 0)
                .Where(viewVar => variableNosWithValues.Contains(viewVar.ApplicationVariableNo))
                .Select(viewVar => viewVar.ApplicationVariableNo)
                .Distinct()
                .ToList();

            // Without a record date there is no key for looking up active triggers, so the list is
            // returned without pruning.
            if (!repository.TryGetRecordDateTimeAtPosition(recordIndex, out var dateTime))
            {
                _logger.LogDebug("[{name}] No log sheet record found for view '{view}'.",
                    nameof(GetTargetVariablesWithValuesForRecord), repository.CurrentViewName);
                return targetVariables;
            }

            // Only triggers for the same record date and view, with no Clear action, are
            // considered.
            var lastValues = _alarmQuery.FetchLastValuesFromActiveAlarm(dateTime, repository.CurrentViewName);
            if (lastValues.Count > 0)
            {
                // A pair must match on variable number and on the exact value string. Example:
                // variable 12 with "7.5" is removed when an active trigger stored (12, "7.5"), but
                // "7.50" would not match.
                var varsToRemove = new HashSet<int>(
                    currentRecord.Where(variable => lastValues.Contains((variable.Key, variable.Value)))
                                 .Select(variable => variable.Key));
                targetVariables = [.. targetVariables.Where(v => !varsToRemove.Contains(v))];
                _logger.LogDebug("[{name}] Removed {count} variables from alarm calculation for view {view}.",
                    nameof(GetTargetVariablesWithValuesForRecord), varsToRemove.Count, repository.CurrentViewName);
            }

            _logger.LogDebug("[{name}] Found {count} variables with values for view '{view}'.",
                nameof(GetTargetVariablesWithValuesForRecord), targetVariables.Count, repository.CurrentViewName);
            return targetVariables;
        }

        /// <summary>
        /// Looks in the cache first, then the database, then inserts. The alarm returned always has
        /// an Id, which CreateAlarmsFromRuleViolations uses as the triggers' AlarmId.
        /// </summary>
        private Alarm GetOrCreateAlarmForCalculationRunId(Options options, int variableNo, string ruleName)
        {
            var timer = new ExecutionTimer(_timingLogger, nameof(GetOrCreateAlarmForCalculationRunId));
            return timer.Using(logger =>
            {
                // May insert an ApplicationVariable row before any alarm exists.
                var variableId = GetOrCreateVariableId(variableNo);
                var key = (options.CalculationRunId, variableId, ruleName);

                if (_alarmCache.TryGetValue(key, out var alarm))
                {
                    return alarm;
                }

                // Each lookup or insert uses its own short-lived context, disposed when the lambda
                // returns.
                using var appDb = QWDbContextFactory.CreateApplication(ConnectionString);
                alarm = appDb.Alarms
                                .AsNoTracking()
                                .FirstOrDefault(a => a.CalculationRunId == options.CalculationRunId &&
                                                          a.ApplicationVariableId == variableId &&
                                                          a.RuleName == ruleName);

                if (alarm != null)
                {
                    _alarmCache[key] = alarm;
                    return alarm;
                }

                // RuleRequireAcknowledgement is fixed when the alarm is created. An alarm found in
                // the cache or database keeps its stored flag.
                alarm = new Alarm
                {
                    CalculationRunId = options.CalculationRunId,
                    ApplicationVariableId = variableId,
                    RuleName = ruleName,
                    CreatedAtUtc = DateTime.UtcNow,
                    CreatedBy = options.Source,
                    TargetViewName = options.TargetViewName,
                    RuleRequireAcknowledgement = GetRuleRequireAcknowledgement(ruleName)
                };
                // Saved right away, in its own context, so it persists even if saving the triggers
                // fails later.
                appDb.Alarms.Add(alarm);

                try
                {
                    appDb.SaveChanges();
                }
                catch (DbUpdateException ex) when (DbExtensions.IsUniqueConstraintViolation(ex))
                {
                    // Another user may have created the alarm in the meantime
                    alarm = appDb.Alarms
                                    .AsNoTracking()
                                    .FirstOrDefault(a => a.CalculationRunId == options.CalculationRunId &&
                                                              a.ApplicationVariableId == variableId &&
                                                              a.RuleName == ruleName);
                    // When a unique-key conflict happens and the row still cannot be read, the
                    // original exception is rethrown and Execute's catch handles it.
                    if (alarm == null)
                    {
                        _logger.LogError(ex, "[{name}] Error while adding alarm.", nameof(GetOrCreateVariableId));
                        throw;
                    }
                }

                // Reached both after a successful insert and after re-reading a row another user
                // created.
                _alarmCache[key] = alarm;
                return alarm;
            });
        }

        /// <summary>
        /// Builds one trigger per violation that has no active trigger yet, then saves all of them
        /// together.
        /// </summary>
        private void CreateAlarmsFromRuleViolations(Options options, IReadOnlyList<QWRuleViolationWrapper> ruleViolations)
        {
            var timer = new ExecutionTimer(_timingLogger, nameof(CreateAlarmsFromRuleViolations));
            timer.Using(logger =>
            {
                if (ruleViolations.Count == 0)
                {
                    _logger.LogInfo("[{name}] No rules violation, no alarm triggers to create.", nameof(CreateAlarmsFromRuleViolations));
                    return;
                }

                _logger.LogInfo("[{name}] Found {ruleViolationCount} rule violations in target view '{viewName}'.",
                    nameof(CreateAlarmsFromRuleViolations), ruleViolations.Count, string.IsNullOrWhiteSpace(options.CalculationViewName) ? "main" : options.CalculationViewName);

                // Limited to the record key when one is set. Otherwise all uncleared triggers in
                // the database are loaded. Keys come back lowercased, with blank view names as
                // empty strings.
                var activeAlarms = _alarmQuery.FetchAllActiveAlarmKeys(options.LogSheetRecordKey);
                var alarmTriggers = new List<AlarmTrigger>();

                // One alarm per (variable, rule) pair, and one trigger for each violating view
                // within that pair.
                foreach (var violationGroup in ruleViolations.GroupBy(g => new { g.VariableNo, g.RuleName }))
                {
                    _logger.LogInfo("[{name}] Creating alarm for variable '{variableNo}' rule '{rulename}'",
                        nameof(CreateAlarmsFromRuleViolations), violationGroup.Key.VariableNo, violationGroup.Key.RuleName);
                    var alarm = GetOrCreateAlarmForCalculationRunId(options, violationGroup.Key.VariableNo, violationGroup.Key.RuleName);

                    foreach (var violation in violationGroup)
                    {
                        // Matches the key shape of FetchAllActiveAlarmKeys so the comparison
                        // ignores case. Example: rule "R1" with a null view gives (id, "r1", "").
                        var key = (alarm.ApplicationVariableId, alarm.RuleName.ToLower(),
                            string.IsNullOrWhiteSpace(violation.ViewName) ? string.Empty : violation.ViewName.ToLower());
                        // This check uses only the set read at the start. Triggers built earlier
                        // in this loop are not added to it.
                        if (activeAlarms.Contains(key))
                        {
                            _logger.LogDebug("[{name}] Variable has an active alarm triggered already. Variable: '{variableId}' Rule: '{ruleName}' View: '{viewName}'",
                                nameof(CreateAlarmsFromRuleViolations), alarm.ApplicationVariableId, alarm.RuleName, violation.ViewName);
                            continue;
                        }

                        var requireAcknowledgement = false;
                        // Only violations in the target view can require acknowledgement, taken
                        // from the alarm's flag. A null violation view never equals
                        // TargetViewName, not even an empty one, so it never requires
                        // acknowledgement.
                        if (options.TargetViewName.Equals(violation.ViewName, StringComparison.OrdinalIgnoreCase))
                        {
                            requireAcknowledgement = alarm.RuleRequireAcknowledgement;
                        }

                        _logger.LogDebug("[{name}] Creating alarm trigger for variable '{variableId}' rule '{ruleName}' view '{viewName}' (RequireAcknowledgement={requireAcknowledgement})",
                            nameof(CreateAlarmsFromRuleViolations), alarm.ApplicationVariableId, alarm.RuleName, violation.ViewName, requireAcknowledgement);
                        var alarmTrigger = new AlarmTrigger
                        {
                            AlarmId = alarm.Id,
                            ViewName = violation.ViewName,
                            LogsheetRecordKey = violation.LogSheetRecordKey,
                            RequireAcknowledgement = requireAcknowledgement,
                            LastValue = violation.LastValue
                        };

                        // Trigger alarm action
                        var alarmAction = new AlarmTriggerAction
                        {
                            Type = AlarmTriggerActionTypes.Trigger.ToString(),
                            CreatedAtUtc = DateTime.UtcNow,
                            CreatedBy = options.Source,
                            Value = options.Reason,
                            AppSchemaVersion = ApplicationFileInfo.Version
                        };
                        // Every new trigger gets exactly one Trigger action, which records Source,
                        // Reason and the application file version.
                        alarmTrigger.AlarmTriggerActions.Add(alarmAction);

                        // Trigger alarm limits
                        foreach (var limit in violation.Limits.GetNonBlankLimits())
                        {
                            var limitValueString = limit.CurrentValue.ToString();
                            // The X-Bar check takes precedence over Type. Example: a fixed limit
                            // of 10.5 gives "10.5 (Fixed)". A limit with IsXBarCalculated gives
                            // "10.5 (Calculated X-Bar)" whatever its Type.
                            if (limit.IsXBarCalculated)
                            {
                                limitValueString += " (Calculated X-Bar)";
                            }
                            else
                            {
                                switch (limit.Type)
                                {
                                    case QWLimitTypes.Calculated:
                                        limitValueString += " (Calculated)";
                                        break;
                                    case QWLimitTypes.Fixed:
                                        limitValueString += " (Fixed)";
                                        break;
                                    default:
                                        _logger.LogWarning("[{name}] Limit '{limitName}' has unexpected type '{limitType}', setting limit value to empty string.",
                                            nameof(CreateAlarmsFromRuleViolations), limit.Name, limit.Type);
                                        // An unexpected type still adds a limit row, but with an
                                        // empty value string.
                                        limitValueString = string.Empty;
                                        break;
                                }
                            }

                            alarmTrigger.AlarmTriggerLimits.Add(new AlarmTriggerLimit
                            {
                                LimitName = limit.Name,
                                Calculated = (limit.Type == QWLimitTypes.Calculated || limit.IsXBarCalculated),
                                LimitValue = limitValueString
                            });
                        }

                        alarmTriggers.Add(alarmTrigger);
                    }
                }

                // Reached when every violation already had an active trigger. No context is
                // opened.
                if (alarmTriggers.Count < 1)
                {
                    _logger.LogWarning("[{name}] No new alarm to create after processing rule violations.", nameof(CreateAlarmsFromRuleViolations));
                    return;
                }

                // A single SaveChanges writes the triggers, actions and limits. If it throws, the
                // error reaches Execute's catch, and the alarms saved earlier stay without these
                // triggers.
                using var appDb = QWDbContextFactory.CreateApplication(ConnectionString);
                _logger.LogDebug("[{name}] Saving new alarms", nameof(CreateAlarmsFromRuleViolations));
                appDb.AlarmTriggers.AddRange(alarmTriggers);
                appDb.SaveChanges();
                return;
            });
        }

        /// <summary>
        /// Returns the id of the ApplicationVariable row for variableNo, inserting the row when
        /// none exists. A concurrent insert by someone else is handled by reading that row back.
        /// </summary>
        private Guid GetOrCreateVariableId(int variableNo)
        {
            var timer = new ExecutionTimer(_timingLogger, nameof(GetOrCreateVariableId));
            return timer.Using(logger =>
            {
                if (_variableIdCache.TryGetValue(variableNo, out var variableId))
                {
                    return variableId;
                }

                var storedVariableId = _alarmQuery.GetApplicationVariableId(variableNo);
                // Null means no row exists for this variable number, so a minimal row holding only
                // VariableNo is inserted.
                if (storedVariableId == null)
                {
                    _logger.LogWarning("[{name}] Could not find application variable for variable no '{variableNo}'. Creating reference.",
                        nameof(GetOrCreateVariableId), variableNo);
                    var variable = new PELTENOR.Data.ApplicationModels.ApplicationVariable { VariableNo = variableNo };
                    try
                    {
                        using (var appDb = QWDbContextFactory.CreateApplication(ConnectionString))
                        {
                            _logger.LogDebug("[{name}] Saving variable", nameof(GetOrCreateVariableId));
                            appDb.ApplicationVariables.Add(variable);
                            appDb.SaveChanges();
                        }
                        // Read after SaveChanges, so the Id assigned to the saved entity is used.
                        storedVariableId = variable.Id;
                    }
                    catch (DbUpdateException ex) when (DbExtensions.IsUniqueConstraintViolation(ex))
                    {
                        // Another user may have created the variable in the meantime
                        _logger.LogDebug("[{name}] Variable was created by another user.", nameof(GetOrCreateVariableId));
                        // The unique-key conflict means the row now exists, so it is queried
                        // again. If it is still missing, the original exception is rethrown.
                        storedVariableId = _alarmQuery.GetApplicationVariableId(variableNo);
                        if (storedVariableId == null)
                        {
                            _logger.LogError(ex, "[{name}] Error while adding variable.", nameof(GetOrCreateVariableId));
                            throw;
                        }
                    }
                }

                // Only successful lookups are cached. A thrown exception leaves the cache
                // unchanged.
                _variableIdCache[variableNo] = storedVariableId.Value;
                return storedVariableId.Value;
            });
        }

        /// <summary>
        /// Both true and false results are cached, so each rule name is queried at most once per
        /// instance.
        /// </summary>
        private bool GetRuleRequireAcknowledgement(string ruleName)
        {
            if (_ruleRequireAcknowledgementCache.TryGetValue(ruleName, out var requireAcknowledgement))
            {
                return requireAcknowledgement;
            }

            requireAcknowledgement = _rulesQuery.DoesRuleRequireAcknowledgment(ruleName);
            _ruleRequireAcknowledgementCache[ruleName] = requireAcknowledgement;
            return requireAcknowledgement;
        }

        /// <summary>
        /// Passes all calculated variables as VariablesToClear, plus the record-only subset, scoped
        /// by the view, record key, reason and source. The command's result is not examined.
        /// </summary>
        private void ClearActiveAlarmsForCalculatedView(Options options, IReadOnlyList<int> variablesToClear,
            IReadOnlyList<int> variablesToClearForRecordOnly
        )
        {
            var command = new ClearActiveAlarmTriggersForViewCommand(_qwApplicationFilePath);
            command.Execute(new ClearActiveAlarmTriggersForViewCommand.Options
            {
                LogSheetRecordKey = options.LogSheetRecordKey,
                ViewName = options.CalculationViewName,
                Reason = options.Reason,
                Source = options.Source,
                VariablesToClear = variablesToClear,
                VariablesToClearForRecordOnly = variablesToClearForRecordOnly
            });
        }

        /// <summary>
        /// Keeps at most one violation for each (view, variable) pair: the one whose rule has the
        /// smallest position in rulesIdentifiers. Example: variable 4 in view "A" breaking rules at
        /// positions 2 and 5 keeps the rule at position 2.
        /// </summary>
        private List<QWRuleViolationWrapper> SelectHighestPriorityRuleViolations(
            IEnumerable<QWRuleViolationWrapper> violations,
            IReadOnlyDictionary<int, string> rulesIdentifiers,
            IReadOnlyList<int> variablesWithValues)
        {
            // With no variables there is nothing to match, so an empty list is returned and no
            // alarms are created.
            if (variablesWithValues == null || variablesWithValues.Count == 0)
            {
                return [];
            }

            var variableSet = new HashSet<int>(variablesWithValues);
            // Inverts position→rule into rule→position. ToDictionary throws if two positions carry
            // the same rule identifier.
            var ruleIdToPosition = rulesIdentifiers.ToDictionary(ri => ri.Value, ri => ri.Key);

            return [.. violations
                .Where(v => variableSet.Contains(v.VariableNo))
                .Select(r =>
                    ruleIdToPosition.TryGetValue(r.RuleName, out int pos)
                        ? new { Rule = r, Position = (int?)pos }
                        : new { Rule = r, Position = (int?)null }
                )
                .Where(x => x.Position.HasValue)
                .GroupBy(x => (x.Rule.ViewName, x.Rule.VariableNo))
                .Select(g => g.OrderBy(x => x.Position).First().Rule)];
        }

        /// <summary>
        /// Read-only database lookups used during the calculation. Each call opens and disposes its
        /// own context.
        /// </summary>
        private sealed class AlarmQuery
        {
            private string? _connectionString;
            private readonly string _qwApplicationFilePath;
            private readonly QWLogger _timingLogger = new QWLogger(typeof(AlarmQuery), logTiming: true);

            public AlarmQuery(string qwApplicationFilePath)
            {
                _qwApplicationFilePath = qwApplicationFilePath;
            }

            /// <summary>
            /// Same lazy pattern as the outer class: rebuilt while the field is null or whitespace.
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

            /// <summary>
            /// Returns null when no ApplicationVariable has this number, which tells the caller to
            /// create the row.
            /// </summary>
            public Guid? GetApplicationVariableId(int variableNo)
            {
                var timer = new ExecutionTimer(_timingLogger, nameof(GetApplicationVariableId));
                return timer.Using(logger =>
                {
                    using var appDb = QWDbContextFactory.CreateApplication(ConnectionString, true, true);
                    return appDb.ApplicationVariables
                        .AsNoTracking()
                        .Where(av => av.VariableNo == variableNo)
                        .Select(av => (Guid?)av.Id)
                        .FirstOrDefault();
                });
            }

            /// <summary>
            /// Returns (variable number, last value) pairs of uncleared triggers for one record
            /// date and view. Duplicate pairs collapse in the set.
            /// </summary>
            public HashSet<(int, string)> FetchLastValuesFromActiveAlarm(DateTime logSheetRecordKey, string viewName)
            {
                var timer = new ExecutionTimer(_timingLogger, nameof(FetchLastValuesFromActiveAlarm));
                return timer.Using(logger =>
                {
                    // Null and whitespace-only names become empty and then match triggers whose
                    // ViewName is null or empty.
                    viewName = string.IsNullOrWhiteSpace(viewName) ? string.Empty : viewName;
                    var clearAction = AlarmTriggerActionTypes.Clear.ToString();
                    using var appDb = QWDbContextFactory.CreateApplication(ConnectionString, true, true);
                    var query = appDb.AlarmTriggers
                        .AsNoTracking()
                        .Where(at => !at.AlarmTriggerActions.Any(ata => ata.Type == clearAction))
                        .Where(at => at.LogsheetRecordKey == logSheetRecordKey);
                    query = string.IsNullOrEmpty(viewName)
                        ? query.Where(at => at.ViewName == null || at.ViewName == string.Empty)
                        : query.Where(at => at.ViewName == viewName);

                    var lastValues = query
                        .Select(at => new { at.Alarm.ApplicationVariable.VariableNo, at.LastValue })
                        .ToArray();
                    _logger.LogDebug("[{name}] Fetched {count} last values for log sheet record '{logSheetRecordKey}' and view '{viewName}'.",
                        nameof(FetchLastValuesFromActiveAlarm), lastValues.Length, logSheetRecordKey, viewName);
                    return new HashSet<(int, string)>(lastValues.Select(at => (at.VariableNo, at.LastValue)));
                });
            }

            /// <summary>
            /// Returns (variable id, rule name, view name) keys of uncleared triggers, optionally
            /// limited to one record date.
            /// </summary>
            public HashSet<(Guid, string, string)> FetchAllActiveAlarmKeys(DateTime? logSheetRecordKey = null)
            {
                var timer = new ExecutionTimer(_timingLogger, nameof(FetchAllActiveAlarmKeys));
                return timer.Using(logger =>
                {
                    var clearAction = AlarmTriggerActionTypes.Clear.ToString();
                    using var appDb = QWDbContextFactory.CreateApplication(ConnectionString, true, true);
                    var query = appDb.AlarmTriggers
                        .AsNoTracking()
                        .Where(at => !at.AlarmTriggerActions.Any(ata => ata.Type == clearAction));
                    if (logSheetRecordKey.HasValue)
                    {
                        query = query.Where(at => at.LogsheetRecordKey == logSheetRecordKey.Value);
                    }

                    // Lowercasing and turning blank names into empty strings happen in memory
                    // after ToArray, giving the key shape that CreateAlarmsFromRuleViolations
                    // builds.
                    return new HashSet<(Guid, string, string)>(query
                        .Select(at => new { at.Alarm.ApplicationVariableId, at.Alarm.RuleName, at.ViewName })
                        .ToArray()
                        .Select(at => (at.ApplicationVariableId, at.RuleName.ToLower(),
                            string.IsNullOrWhiteSpace(at.ViewName) ? string.Empty : at.ViewName.ToLower())));
                });
            }
        }

        /// <summary>
        /// Reads rule options from the shared configuration database, not the application database.
        /// The configuration is created on first use.
        /// </summary>
        private sealed class RulesQuery
        {
            private readonly QWLogger _timingLogger = new QWLogger(typeof(RulesQuery), logTiming: true);
            private SharedConfigOptions? _config;
            private SharedConfigOptions Config
            {
                get
                {
                    _config ??= SharedConfigOptions.Create();
                    return _config;
                }
            }

            /// <summary>
            /// True only if some NotificationEmailRuleOptions row has this rule identifier with
            /// RequireAcknowledgment set. A rule with no row gives false.
            /// </summary>
            public bool DoesRuleRequireAcknowledgment(string ruleName)
            {
                var timer = new ExecutionTimer(_timingLogger, nameof(DoesRuleRequireAcknowledgment));
                return timer.Using(logger =>
                {
                    using var db = QWDbContextFactory.Create(Config.Connections, true, true);
                    return db.NotificationEmailRuleOptions
                        .AsNoTracking()
                        .Any(r => r.RuleIdentifier == ruleName && r.RequireAcknowledgment);
                });
            }
        }
    }

}
