/*
 * Finds alarm triggers in an application's database that still need a notification, sends
 * rule-violation and then acknowledgement notifications for them, and records each outcome as an
 * alarm trigger action. Schedule only enqueues the options; Execute checks the application file,
 * then runs the violation pass followed by the acknowledgement pass. Each pass uses the nested
 * AlarmQuery to read pending triggers and their limits, builds notification options from the
 * trigger, the rules file and the application file's field info, and sends them. A successful send
 * writes a Notification action through AddNotificationAction, and that action keeps the trigger
 * out of the next pending query. The rules file and application file are loaded lazily once per
 * instance and shared by both passes.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using JetBrains.Annotations;
using Microsoft.EntityFrameworkCore;
using PELTENOR.Core.Configuration.Options;
using PELTENOR.Core.Data;
using PELTENOR.Core.Infrastructure.Messaging;
using PELTENOR.Data;
using PELTENOR.Data.ApplicationModels;
using PELTENOR.LegacyCOM.Interop;
using QWAccess60 = PELTENOR.LegacyCOM.Interop.QWAccess60;
using PELTENOR.Logging;
using PELTENOR.Shared;

namespace PELTENOR.Core.Features.Alarms.Tasks
{
    /// <summary>
    /// Runs over a PELTENOR Application that's supplied in the options, and sends out notifications
    /// of active alarm triggers.
    /// </summary>
    [PublicAPI]
    public sealed class SendAlarmsNotificationTask
    {
        private static readonly QWLogger _logger = new(typeof(SendAlarmsNotificationTask));
        /// <summary>
        /// Separate logger handed to every ExecutionTimer in this class; unlike _logger it is
        /// constructed with notConfigureable set.
        /// </summary>
        private static readonly QWLogger _timingLogger = new(typeof(SendAlarmsNotificationTask), notConfigureable: true);

        /// <summary>
        /// Caches behind the two properties below: null until first read, then reused for every
        /// trigger this instance processes.
        /// </summary>
        private QWAccess60.QWTFileInfo _applicationFileInfo;
        private QWAccess60.QWRulesFileInfo _rulesFileInfo;
        private readonly SendAlarmsNotificationTaskOptions _options;

        /// <summary>
        /// Loads the rules file named in the shared configuration on first access and keeps it, so
        /// a run does not see later changes to that file.
        /// </summary>
        private QWAccess60.QWRulesFileInfo RulesFileInfo
        {
            get
            {
                if (_rulesFileInfo == null)
                {
                    var sharedOptions = SharedConfigOptions.Create();
                    _rulesFileInfo = QWAccess60.QWRulesFileInfo.Load(sharedOptions.System.RulesFile);
                }

                return _rulesFileInfo;
            }
        }

        /// <summary>
        /// Loads the application file on first access; it supplies the title, the variable field
        /// info and the schema version stamped on every recorded action.
        /// </summary>
        private QWAccess60.QWTFileInfo ApplicationFileInfo
        {
            get
            {
                if (_applicationFileInfo == null)
                {
                    _applicationFileInfo = QWAccess60.QWTFileInfo.Load(_options.ApplicationFilePath);
                }

                return _applicationFileInfo;
            }
        }

        /// <summary>
        /// Creates a new SendAlarmsNotificationTask instance.
        /// </summary>
        public SendAlarmsNotificationTask(SendAlarmsNotificationTaskOptions options)
        {
            // ApplicationFilePath and Source are read throughout the task; Source becomes
            // CreatedBy on recorded actions.
            _options = options;
        }

        /// <summary>
        /// Schedules the task to be executed for the given application file. This adds the task
        /// to the message queue.
        /// </summary>
        /// <param name="applicationFilePath">The path to the PELTENOR Application file.</param>
        /// <param name="source">Source of the request, used for logging and auditing purposes.</param>
        /// <returns>The identifier of the task that was created.</returns>
        [PublicAPI]
        public static long Schedule(string applicationFilePath, string source)
        {
            var options = new SendAlarmsNotificationTaskOptions()
            {
                ApplicationFilePath = applicationFilePath,
                Source = source
            };

            // Only queues the options and returns the identifier from the queue; no notification
            // work happens here.
            return QWMessageQueue.Enqueue(options);
        }

        /// <summary>
        /// Executes the task.
        /// </summary>
        [PublicAPI]
        public Task Execute()
        {
            // A missing application file skips both passes with a warning and records nothing.
            if (!System.IO.File.Exists(_options.ApplicationFilePath))
            {
                _logger.LogWarning("[{name}] Application file '{application}' does not exist. Skipping sending alarms notifications.", nameof(Execute), _options.ApplicationFilePath);

                return Task.CompletedTask;
            }

            // Files in a temporary folder are skipped the same way, so no database is opened for
            // them.
            if (PathUtils.IsFileInTempFolder(_options.ApplicationFilePath))
            {
                _logger.LogWarning("[{name}] Application file '{application}' is located in a temporary folder. Skipping sending alarms notifications.", nameof(Execute), _options.ApplicationFilePath);

                return Task.CompletedTask;
            }

            // The violation pass runs before the acknowledgement pass; the work is synchronous and
            // the returned task is already completed.
            new ExecutionTimer(_timingLogger, "Execute").Using(_ =>
            {
                SendRuleViolationNotifications();
                SendAcknowledgementNotifications();
            });

            return Task.CompletedTask;
        }

        private void SendRuleViolationNotifications()
        {
            new ExecutionTimer(_timingLogger, "SendRuleViolationNotifications").Using(logger =>
            {
                _logger.LogInfo("[{name}] Sending pending alarm trigger notifications for application '{application}'", nameof(SendRuleViolationNotifications), _options.ApplicationFilePath);

                // Checked before any database access, so when no violation notification is enabled
                // the database is not queried.
                if (!RulesViolationNotification.HasAnyNotificationEnabled())
                {
                    _logger.LogInfo("[{name}] No rule violation notifications are enabled, skipping notification sending.", nameof(SendRuleViolationNotifications));
                    return;
                }

                // One AlarmQuery serves the trigger fetch and every limits fetch, so its
                // connection string is built only once per pass.
                var query = new AlarmQuery(_options.ApplicationFilePath);
                var alarmTriggers = query.FetchAlarmTriggersWithPendingViolationNotifications();

                if (alarmTriggers.Length == 0)
                {
                    _logger.LogInfo("[{name}] No active alarm triggers found, no notifications to send.", nameof(SendRuleViolationNotifications));
                    return;
                }

                // Each trigger gets its own limits query and its own send, and its outcome is
                // recorded separately.
                foreach (var alarmTrigger in alarmTriggers)
                {
                    var alarmTriggerLimits = query.FetchLimitsForTrigger(alarmTrigger);

                    SendRuleViolationNotifications(alarmTrigger, alarmTriggerLimits);
                }
            });
        }

        private void SendRuleViolationNotifications(AlarmTrigger alarmTrigger, AlarmTriggerLimit[] alarmTriggerLimits)
        {
            new ExecutionTimer(_timingLogger, "SendRuleViolationNotifications").Using(logger =>
            {
                // Limit names are matched case-insensitively; a name missing from the limits
                // yields the default value, and two limits whose names differ only in case make
                // ToDictionary throw.
                var limits = alarmTriggerLimits.ToDictionary(l => l.LimitName, l => l.LimitValue, StringComparer.OrdinalIgnoreCase);

                string ruleDescription;

                // The three description parts are joined with spaces and trimmed at the ends only,
                // so Desc1 "High", Desc2 empty, Desc3 "temp" gives "High  temp" with a double
                // space inside.
                if (RulesFileInfo.TryGetRule(alarmTrigger.Alarm.RuleName, out var rule))
                {
                    ruleDescription = $"{rule.Desc1} {rule.Desc2} {rule.Desc3}".Trim();
                }
                else
                {
                    ruleDescription = string.Empty;
                }

                // The field info is looked up by variable number and may be null, in which case
                // the name falls back to "(unknown)" and decimals falls back to 0.
                var fieldInfo = QWAccess60.QWFileParser.GetFieldInfo(ApplicationFileInfo.Sections, alarmTrigger.Alarm.ApplicationVariable.VariableNo);

                var variableName = fieldInfo?.GetStringOrNull("NAME")?.ToString() ?? "(unknown)";

                // Define the decimals so that for sending notifications we can format any limit values correctly
                int.TryParse(fieldInfo?.GetStringOrNull("DECIMALS") ?? "0", out var decimals);

                // VariableNo and VariablePosition are both set from VariableNo. RecordDate and
                // RecordTime stay null when the trigger has no logsheet record key. The trigger
                // time is converted from UTC to local time with the offset suffix. A DECIMALS
                // value that does not parse leaves decimals at 0 for every limit.
                var options = new RulesViolationNotificationOptions()
                {
                    ApplicationFilePath = _options.ApplicationFilePath,
                    ApplicationTitle = ApplicationFileInfo.Title,
                    VariableNo = alarmTrigger.Alarm.ApplicationVariable.VariableNo.ToString(),
                    VariablePosition = alarmTrigger.Alarm.ApplicationVariable.VariableNo.ToString(),
                    VariableName = variableName,
                    RecordDate = alarmTrigger.LogsheetRecordKey?.ToString("yyyy-MM-dd"),
                    RecordTime = alarmTrigger.LogsheetRecordKey?.ToString("HH:mm:ss"),
                    TriggerDateTime = alarmTrigger.Alarm.CreatedAtUtc.ToLocalTime().ToString("yyyy-MM-dd HH:mm:ssK"),
                    RuleIdentifier = alarmTrigger.Alarm.RuleName,
                    RuleDescription = ruleDescription,
                    Value = alarmTrigger.LastValue,
                    UserName = alarmTrigger.Alarm.CreatedBy,
                    ViewName = alarmTrigger.ViewName,
                    // Limits
                    USL = limits.GetValueOrDefault("USL").FormatLimitString(decimals),
                    UCL = limits.GetValueOrDefault("UCL").FormatLimitString(decimals),
                    UWL = limits.GetValueOrDefault("UWL").FormatLimitString(decimals),
                    TGT = limits.GetValueOrDefault("TGT").FormatLimitString(decimals),
                    LWL = limits.GetValueOrDefault("LWL").FormatLimitString(decimals),
                    LCL = limits.GetValueOrDefault("LCL").FormatLimitString(decimals),
                    LSL = limits.GetValueOrDefault("LSL").FormatLimitString(decimals),
                };

                // Success records Notification with reason RuleViolation, which removes the
                // trigger from the pending query. A real failure records NotificationError with
                // the message; that type does not match the pending filter, so the trigger is
                // tried again on the next run. IsNothingToDo records nothing and leaves the
                // trigger pending.
                var notification = new RulesViolationNotification(options);
                var result = notification.Send();

                if (result.Success)
                {
                    // Register a notification action
                    AddNotificationAction(alarmTrigger.Id, AlarmTriggerActionTypes.Notification.ToString(), AlarmNotificationReasons.RuleViolation.ToString());
                }
                else if (!result.IsNothingToDo)
                {
                    // Only register a notification error if something was to be done, when nothing was to be done
                    // we do not need to log an error action.
                    AddNotificationAction(alarmTrigger.Id, AlarmTriggerActionTypes.NotificationError.ToString(), result.Message);
                }
            });
        }

        private void SendAcknowledgementNotifications()
        {
            // Same shape as the violation pass, but selects acknowledged triggers that have not
            // yet had an acknowledgement notification.
            new ExecutionTimer(_timingLogger, "SendAcknowledgementNotifications").Using(logger =>
            {
                _logger.LogInfo("[{name}] Sending pending alarm acknowledgement notifications for application '{application}'", nameof(SendAcknowledgementNotifications), _options.ApplicationFilePath);

                // Skipped before any database query when no acknowledgement notification is
                // enabled.
                if (!AlarmAcknowledgedNotification.HasAnyNotificationEnabled())
                {
                    _logger.LogInfo("[{name}] No alarm acknowledgement notifications are enabled, skipping notification sending.", nameof(SendAcknowledgementNotifications));
                    return;
                }

                var query = new AlarmQuery(_options.ApplicationFilePath);
                var alarmTriggers = query.FetchAlarmTriggersWithPendingAcknowledgeNotifications();

                if (alarmTriggers.Length == 0)
                {
                    _logger.LogInfo("[{name}] No active alarm triggers found, no notifications to send.", nameof(SendAcknowledgementNotifications));
                    return;
                }

                foreach (var alarmTrigger in alarmTriggers)
                {
                    var alarmTriggerLimits = query.FetchLimitsForTrigger(alarmTrigger);

                    SendAcknowledgementNotifications(alarmTrigger, alarmTriggerLimits);
                }
            });
        }

        private void SendAcknowledgementNotifications(AlarmTrigger alarmTrigger, AlarmTriggerLimit[] alarmTriggerLimits)
        {
            new ExecutionTimer(_timingLogger, "SendAcknowledgementNotifications").Using(logger =>
            {
                // Uses a fresh AlarmQuery and takes the earliest Acknowledged action by
                // CreatedAtUtc. The database query already filters the type exactly; the in-memory
                // check repeats it ignoring case.
                var acknowledgementAction = new AlarmQuery(_options.ApplicationFilePath)
                    .FetchAcknowledgementsForTrigger(alarmTrigger)
                    .OrderBy(ata => ata.CreatedAtUtc)
                    .FirstOrDefault(ata => ata.Type.Equals(AlarmTriggerActionTypes.Acknowledged.ToString(), StringComparison.OrdinalIgnoreCase));

                // Without an acknowledgement no action is recorded, so the trigger stays pending
                // and is looked at again on the next run.
                if (acknowledgementAction == null)
                {
                    // We're listing these entities based upon there having been an acknowledgement action, so this can't be null.
                    _logger.LogWarning("[{name}] No acknowledgement action found for alarm trigger {alarmTriggerId} when attempting to send acknowledgement notification.", nameof(SendAcknowledgementNotifications), alarmTrigger.Id);

                    return;
                }

                // Same case-insensitive limit lookup as the violation path, with the same rule for
                // missing or duplicate names.
                var limits = alarmTriggerLimits.ToDictionary(l => l.LimitName, l => l.LimitValue, StringComparer.OrdinalIgnoreCase);

                string ruleDescription;
                if (RulesFileInfo.TryGetRule(alarmTrigger.Alarm.RuleName, out var rule))
                {
                    ruleDescription = $"{rule.Desc1} {rule.Desc2} {rule.Desc3}".Trim();
                }
                else
                {
                    ruleDescription = string.Empty;
                }

                // As in the violation path, a null field info gives "(unknown)" and zero decimals.
                var fieldInfo = QWAccess60.QWFileParser.GetFieldInfo(ApplicationFileInfo.Sections, alarmTrigger.Alarm.ApplicationVariable.VariableNo);
                var variableName = fieldInfo?.GetStringOrNull("NAME")?.ToString() ?? "(unknown)";

                // Define the decimals so that for sending notifications we can format any limit values correctly
                // We need this as limit values come from the logsheet file and thus the full string length is used
                // to represent the value, we need to parse the actual value with the correct decimals to show the correct
                // value in the notification.
                int.TryParse(fieldInfo?.GetStringOrNull("DECIMALS") ?? "0", out var decimals);

                // Both times are UTC, so the difference does not depend on the local time zone.
                // For 1 day 2 hours 3 minutes 4 seconds the format below yields "1d 2h 3m 4s";
                // hours, minutes and seconds are components, not totals.
                var timeToAcknowledge = acknowledgementAction.CreatedAtUtc - alarmTrigger.Alarm.CreatedAtUtc;

                // CreatedBy, AcknowledgedBy and Reason come from the earliest acknowledgement
                // action, not from the alarm. Both time fields are local times with an offset.
                var options = new AlarmAcknowledgedNotificationOptions()
                {
                    ApplicationFilePath = _options.ApplicationFilePath,
                    ApplicationTitle = ApplicationFileInfo.Title,
                    ViewName = alarmTrigger.ViewName,
                    VariableNo = alarmTrigger.Alarm.ApplicationVariable.VariableNo.ToString(),
                    VariablePosition = alarmTrigger.Alarm.ApplicationVariable.VariableNo.ToString(),
                    VariableName = variableName,
                    Value = alarmTrigger.LastValue,
                    RecordDate = alarmTrigger.LogsheetRecordKey?.ToString("yyyy-MM-dd"),
                    RecordTime = alarmTrigger.LogsheetRecordKey?.ToString("HH:mm:ss"),
                    TriggeredAt = alarmTrigger.Alarm.CreatedAtUtc.ToLocalTime().ToString("yyyy-MM-dd HH:mm:ssK"),
                    RuleIdentifier = alarmTrigger.Alarm.RuleName,
                    RuleDescription = ruleDescription,
                    CreatedBy = acknowledgementAction.CreatedBy,
                    AcknowledgedBy = acknowledgementAction.AcknowledgedBy,
                    AcknowledgedAt = acknowledgementAction.CreatedAtUtc.ToLocalTime().ToString("yyyy-MM-dd HH:mm:ssK"),
                    TimeToAcknowledge = $"{timeToAcknowledge:%d}d {timeToAcknowledge:%h}h {timeToAcknowledge:%m}m {timeToAcknowledge:%s}s",
                    Reason = acknowledgementAction.Value,
                    // Limits
                    USL = limits.GetValueOrDefault("USL").FormatLimitString(decimals),
                    UCL = limits.GetValueOrDefault("UCL").FormatLimitString(decimals),
                    UWL = limits.GetValueOrDefault("UWL").FormatLimitString(decimals),
                    TGT = limits.GetValueOrDefault("TGT").FormatLimitString(decimals),
                    LWL = limits.GetValueOrDefault("LWL").FormatLimitString(decimals),
                    LCL = limits.GetValueOrDefault("LCL").FormatLimitString(decimals),
                    LSL = limits.GetValueOrDefault("LSL").FormatLimitString(decimals),
                };

                // Success records Notification with reason AlarmAcknowledged, which ends the
                // pending state. A real failure records NotificationError and is retried on the
                // next run; IsNothingToDo records nothing.
                var notification = new AlarmAcknowledgedNotification(options);
                var result = notification.Send();

                if (result.Success)
                {
                    // Register a notification action
                    AddNotificationAction(alarmTrigger.Id, AlarmTriggerActionTypes.Notification.ToString(), AlarmNotificationReasons.AlarmAcknowledged.ToString());
                }
                else if (!result.IsNothingToDo)
                {
                    // Only register a notification error if something was to be done, when nothing was to be done
                    // we do not need to log an error action.
                    AddNotificationAction(alarmTrigger.Id, AlarmTriggerActionTypes.NotificationError.ToString(), result.Message);
                }
            });
        }

        /// <summary>
        /// Opens a writable context for each call and saves one action at a time, so each trigger's
        /// record is committed independently of the others. It stamps the current UTC time, the
        /// task's Source and the application schema version, reading ApplicationFileInfo if it is
        /// not yet loaded.
        /// </summary>
        private void AddNotificationAction(Guid alarmTriggerId, string actionType, string actionValue)
        {
            using var context = QWDbContextFactory.CreateApplication(QWApplicationDbContext.BuildConnectionString(_options.ApplicationFilePath));

            // Register a notification action
            var action = new AlarmTriggerAction()
            {
                AlarmTriggerId = alarmTriggerId,
                Type = actionType,
                Value = actionValue,
                CreatedAtUtc = DateTime.UtcNow,
                CreatedBy = _options.Source,
                AppSchemaVersion = ApplicationFileInfo.Version
            };

            context.AlarmTriggerActions.Add(action);
            context.SaveChanges();
        }

        /// <summary>
        /// Each query opens its own read-only, non-tracking context and materializes the results to
        /// an array before the context is disposed; callers use those entities afterwards.
        /// </summary>
        private class AlarmQuery
        {
            private string _connectionString;
            private readonly string _qwApplicationFilePath;
            private readonly QWLogger _TimingLogger = new(typeof(AlarmQuery), notConfigureable: true);

            public AlarmQuery(string qwApplicationFilePath)
            {
                _qwApplicationFilePath = qwApplicationFilePath;
            }

            private string ConnectionString
            {
                get
                {
                    // A null or whitespace value counts as unset, so the string is built once per
                    // AlarmQuery instance and reused after that.
                    if (string.IsNullOrWhiteSpace(_connectionString))
                    {
                        _connectionString = QWApplicationDbContext.BuildConnectionString(_qwApplicationFilePath);
                    }

                    return _connectionString;
                }
            }

            public AlarmTrigger[] FetchAlarmTriggersWithPendingViolationNotifications()
            {
                return new ExecutionTimer(_TimingLogger, "FetchAlarmTriggersWithPendingViolationNotifications").Using(logger =>
                {
                    // Include loads Alarm and ApplicationVariable, which the send methods
                    // dereference for the rule name, creation time and variable number.
                    using var context = QWDbContextFactory.CreateApplication(ConnectionString, asReadOnly: true);

                    // Pending means: not closed, the trigger's view equals the alarm's target view
                    // (both null also counts as a match), and no Notification action with reason
                    // RuleViolation exists. NotificationError actions do not exclude a trigger.
                    var pendingTriggers = context.AlarmTriggers
                        .AsNoTracking()
                        .Include(at => at.Alarm.ApplicationVariable)
                        // A rule violation notification action marks the state 'notification sent',
                        // so when there is no such action we need to send a notification.
                        .Where(a =>
                            !a.AlarmTriggerActions.Any(ata => ata.Type == AlarmTriggerActionTypes.Closed.ToString())
                            && (a.ViewName == a.Alarm.TargetViewName || (a.ViewName == null && a.Alarm.TargetViewName == null))
                            && !a.AlarmTriggerActions.Any(ata => ata.Type == AlarmTriggerActionTypes.Notification.ToString() && ata.Value == AlarmNotificationReasons.RuleViolation.ToString()));

                    return pendingTriggers.ToArray();
                });
            }

            public AlarmTrigger[] FetchAlarmTriggersWithPendingAcknowledgeNotifications()
            {
                return new ExecutionTimer(_TimingLogger, "FetchAlarmTriggersWithPendingAcknowledgeNotifications").Using(logger =>
                {
                    using var context = QWDbContextFactory.CreateApplication(ConnectionString, asReadOnly: true);

                    // Pending means: not closed, at least one Acknowledged action, and no
                    // Notification action with reason AlarmAcknowledged. Unlike the violation
                    // query, there is no view filter.
                    var pendingTriggers = context.AlarmTriggers
                        .AsNoTracking()
                        .Include(at => at.Alarm.ApplicationVariable)
                        // An acknowledge notification action marks the state 'acknowledge notification sent',
                        // so when an acknowledged trigger has no such action we need to send an acknowledge notification.
                        .Where(a =>
                            !a.AlarmTriggerActions.Any(ata => ata.Type == AlarmTriggerActionTypes.Closed.ToString())
                            && a.AlarmTriggerActions.Any(ata => ata.Type == AlarmTriggerActionTypes.Acknowledged.ToString())
                            && !a.AlarmTriggerActions.Any(ata => ata.Type == AlarmTriggerActionTypes.Notification.ToString() && ata.Value == AlarmNotificationReasons.AlarmAcknowledged.ToString()));

                    return pendingTriggers.ToArray();
                });
            }

            /// <summary>
            /// Returns only this trigger's Acknowledged actions, unordered; the caller chooses the
            /// earliest.
            /// </summary>
            public AlarmTriggerAction[] FetchAcknowledgementsForTrigger(AlarmTrigger alarmTrigger)
            {
                return new ExecutionTimer(_TimingLogger, "FetchAcknowledgementsForTrigger").Using(logger =>
                {
                    using var context = QWDbContextFactory.CreateApplication(ConnectionString, asReadOnly: true);

                    var actions = context.AlarmTriggerActions
                        .AsNoTracking()
                        .Where(ata => ata.AlarmTriggerId == alarmTrigger.Id && ata.Type == AlarmTriggerActionTypes.Acknowledged.ToString());

                    return actions.ToArray();
                });
            }

            /// <summary>
            /// Returns every limit row of the trigger; an empty array leaves every limit at its
            /// default value in the options.
            /// </summary>
            public AlarmTriggerLimit[] FetchLimitsForTrigger(AlarmTrigger alarmTrigger)
            {
                return new ExecutionTimer(_TimingLogger, "FetchLimitsForTrigger").Using(logger =>
                {
                    using var context = QWDbContextFactory.CreateApplication(ConnectionString, asReadOnly: true);

                    var limits = context.AlarmTriggerLimits
                        .AsNoTracking()
                        .Where(ata => ata.AlarmTriggerId == alarmTrigger.Id);

                    return limits.ToArray();
                });
            }
        }
    }
}
