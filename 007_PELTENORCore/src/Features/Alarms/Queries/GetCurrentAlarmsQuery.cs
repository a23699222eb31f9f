/*
 * Runs read-only queries against the application database that report which alarm triggers of a
 * named view are still open. Each public method opens its own no-tracking context from a lazily
 * built connection string, runs one query inside an ExecutionTimer that shares one logger, and
 * disposes the context before it returns. Whether a trigger is open depends on the actions
 * attached to it. A Clear action removes the trigger from the list and from every count and check.
 * The acknowledgement checks also drop triggers that have an Acknowledge action. The methods can
 * be called in any order.
 */
using System.Collections.Generic;
using System.Linq;
using Microsoft.EntityFrameworkCore;
using PELTENOR.Core.Data;
using PELTENOR.Data;
using PELTENOR.Data.ApplicationModels;
using PELTENOR.Logging;

namespace PELTENOR.Core.Features.Alarms.Queries
{
    public sealed class GetCurrentAlarmsQuery
    {
        /// <summary>
        /// Not readonly because the ConnectionString property fills it on first read.
        /// </summary>
        private string _connectionString;
        private readonly string _qwApplicationFilePath;
        /// <summary>
        /// One logger that every method hands to its ExecutionTimer, so all query timings go
        /// through the same instance.
        /// </summary>
        private readonly QWLogger _timingLogger = new QWLogger(typeof(GetCurrentAlarmsQuery), true);

        public GetCurrentAlarmsQuery(string qwApplicationFilePath)
        {
            _qwApplicationFilePath = qwApplicationFilePath;
        }

        /// <summary>
        /// Builds the connection string from the application file path on first use and reuses it
        /// afterwards. If the builder returns an empty or whitespace string, the next read builds
        /// it again.
        /// </summary>
        private string ConnectionString
        {
            get
            {
                if (string.IsNullOrWhiteSpace(_connectionString))
                {
                    _connectionString =
                        QWApplicationDbContext.BuildConnectionString(_qwApplicationFilePath);
                }

                return _connectionString;
            }
        }

        public IReadOnlyList<GetCurrentAlarmsResponse> Get(string viewName)
        {
            return new ExecutionTimer(_timingLogger, nameof(Get)).Using(logger =>
            {
                using (QWApplicationDbContext context = QWDbContextFactory.CreateApplication(ConnectionString, true,
                    true))
                {
                    // The action Type column is compared as text, so the enum values are turned
                    // into strings first. They are held in locals so the query captures them as
                    // values instead of calling ToString inside the expression.
                    string acknowledge = AlarmTriggerActionTypes.Acknowledge.ToString();
                    string clear = AlarmTriggerActionTypes.Clear.ToString();

                    // Triggers of the view that have any Clear action are left out. Example: a
                    // trigger with Acknowledge actions at 10:00 and 10:05 and no Clear is listed
                    // with AcknowledgedAtUtc 10:05 and that action's CreatedBy. With no
                    // Acknowledge action, LastAck is null and both acknowledgement fields stay
                    // null. RequireAcknowledgement is returned as data, not used as a filter.
                    return context.AlarmTriggers
                        .AsNoTracking()
                        .Where(at => at.ViewName == viewName &&
                                     !at.AlarmTriggerActions.Any(ata =>
                                         ata.Type == clear))
                        .Select(at =>
                            new
                            {
                                at,
                                LastAck = at.AlarmTriggerActions.Where(ata =>
                                        ata.Type == acknowledge)
                                    .OrderByDescending(ata => ata.CreatedAtUtc)
                                    .Select(ata => new { ata.CreatedAtUtc, ata.CreatedBy })
                                    .FirstOrDefault()
                            })
                        .Select(x => new GetCurrentAlarmsResponse
                        {
                            AlarmTriggerId = x.at.Id,
                            VariableNo = x.at.Alarm.ApplicationVariable.VariableNo,
                            RuleName = x.at.Alarm.RuleName,
                            CreatedAtUtc = x.at.Alarm.CreatedAtUtc,
                            CreatedBy = x.at.Alarm.CreatedBy,
                            LogsheetRecordKey = x.at.LogsheetRecordKey,
                            RequireAcknowledgement = x.at.RequireAcknowledgement,
                            AcknowledgedBy = x.LastAck != null ? x.LastAck.CreatedBy : null,
                            AcknowledgedAtUtc = x.LastAck != null ? x.LastAck.CreatedAtUtc : null,
                            LastValue = x.at.LastValue,
                        })
                        .ToList();
                }
            });
        }

        public int GetCount(string viewName)
        {
            return new ExecutionTimer(_timingLogger, nameof(GetCount)).Using(logger =>
            {
                using (QWApplicationDbContext context = QWDbContextFactory.CreateApplication(ConnectionString, true,
                    true))
                {
                    string clear = AlarmTriggerActionTypes.Clear.ToString();

                    // Stays an IQueryable, so Contains below becomes part of the same database
                    // query rather than loading the ids into memory. Distinct lists a trigger once
                    // even if it was cleared several times.
                    IQueryable<System.Guid> clearedTriggerIds = context.AlarmTriggerActions
                        .AsNoTracking()
                        .Where(ata => ata.Type == clear)
                        .Select(ata => ata.AlarmTriggerId)
                        .Distinct();

                    // Applies the same rule as Get (view matches, no Clear action), so for
                    // unchanged data it equals the number of rows Get returns.
                    return context.AlarmTriggers
                        .AsNoTracking()
                        .Where(at => at.ViewName == viewName && !clearedTriggerIds.Contains(at.Id))
                        .Count();
                }
            });
        }

        public System.DateTime? GetLatestAlarmTriggerActionDateTimeUtc(string viewName)
        {
            return new ExecutionTimer(_timingLogger, nameof(GetLatestAlarmTriggerActionDateTimeUtc))
                .Using(logger =>
                {
                    using (QWApplicationDbContext context = QWDbContextFactory.CreateApplication(ConnectionString,
                        true,
                        true))
                    {
                        // Takes the newest action of any type across every trigger in the view,
                        // including cleared ones. When the view has no actions, FirstOrDefault
                        // yields default(DateTime).
                        System.DateTime latestViewAlarmTriggerActionUtc =
                            context.AlarmTriggerActions
                                .AsNoTracking()
                                .Where(ata => ata.AlarmTrigger.ViewName == viewName)
                                .OrderByDescending(ata => ata.CreatedAtUtc)
                                .Select(ata => ata.CreatedAtUtc)
                                .FirstOrDefault();

                        // Maps default(DateTime), 0001-01-01, to null. An action actually stamped
                        // with that value would also read as null.
                        return latestViewAlarmTriggerActionUtc == default
                            ? (System.DateTime?)null
                            : latestViewAlarmTriggerActionUtc;
                    }
                });
        }

        public int GetRequiredAcknowledgmentCount(string viewName)
        {
            return new ExecutionTimer(_timingLogger, nameof(GetRequiredAcknowledgmentCount)).Using(
                logger =>
                {
                    using (QWApplicationDbContext context = QWDbContextFactory.CreateApplication(ConnectionString,
                        true,
                        true))
                    {
                        string clear = AlarmTriggerActionTypes.Clear.ToString();
                        string acknowledge = AlarmTriggerActionTypes.Acknowledge.ToString();

                        // A trigger counts as acted on once it has either a Clear or an
                        // Acknowledge action. Example: a trigger with only an Acknowledge action
                        // is excluded, just like one that was cleared.
                        IQueryable<System.Guid> actedOnTriggerIds = context.AlarmTriggerActions
                            .AsNoTracking()
                            .Where(ata => ata.Type == clear || ata.Type == acknowledge)
                            .Select(ata => ata.AlarmTriggerId)
                            .Distinct();

                        // Counts only triggers that require acknowledgement and have no Clear or
                        // Acknowledge action yet.
                        return context.AlarmTriggers
                            .AsNoTracking()
                            .Where(at =>
                                at.RequireAcknowledgement &&
                                at.ViewName == viewName &&
                                !actedOnTriggerIds.Contains(at.Id))
                            .Count();
                    }
                });
        }

        /// <summary>
        /// Reports whether one variable in the view still has a trigger with neither a Clear nor an
        /// Acknowledge action.
        /// </summary>
        public bool HasAnyUnacknowledgedAlarms(string viewName, int variableNo)
        {
            return new ExecutionTimer(_timingLogger, nameof(HasAnyUnacknowledgedAlarms)).Using(logger =>
            {
                using (QWApplicationDbContext context = QWDbContextFactory.CreateApplication(ConnectionString, true,
                    true))
                {
                    string clear = AlarmTriggerActionTypes.Clear.ToString();
                    string acknowledge = AlarmTriggerActionTypes.Acknowledge.ToString();

                    IQueryable<System.Guid> actedOnTriggerIds = context.AlarmTriggerActions
                        .AsNoTracking()
                        .Where(ata => ata.Type == clear || ata.Type == acknowledge)
                        .Select(ata => ata.AlarmTriggerId)
                        .Distinct();

                    // Unlike GetRequiredAcknowledgmentCount, this does not check
                    // RequireAcknowledgement, so an unacted trigger that needs no acknowledgement
                    // still returns true. The variable is matched through
                    // Alarm.ApplicationVariable.VariableNo, and Any stops at the first match.
                    return context.AlarmTriggers
                        .AsNoTracking()
                        .Where(at =>
                            at.ViewName == viewName &&
                            at.Alarm.ApplicationVariable.VariableNo == variableNo &&
                            !actedOnTriggerIds.Contains(at.Id))
                        .Any();
                }
            });
        }

        /// <summary>
        /// Works like HasAnyUnacknowledgedAlarms but is limited to a single logsheet record of the
        /// variable.
        /// </summary>
        public bool HasUnacknowledgedAlarmsForRecord(string viewName, int variableNo,
            System.DateTime recordKey)
        {
            return new ExecutionTimer(_timingLogger, nameof(HasUnacknowledgedAlarmsForRecord)).Using(
                logger =>
                {
                    using (QWApplicationDbContext context = QWDbContextFactory.CreateApplication(ConnectionString,
                        true,
                        true))
                    {
                        string clear = AlarmTriggerActionTypes.Clear.ToString();
                        string acknowledge = AlarmTriggerActionTypes.Acknowledge.ToString();

                        IQueryable<System.Guid> actedOnTriggerIds = context.AlarmTriggerActions
                            .AsNoTracking()
                            .Where(ata => ata.Type == clear || ata.Type == acknowledge)
                            .Select(ata => ata.AlarmTriggerId)
                            .Distinct();

                        // The record key is matched by exact DateTime equality, so a key that
                        // differs in any tick finds no trigger and returns false.
                        return context.AlarmTriggers
                            .AsNoTracking()
                            .Where(at =>
                                at.LogsheetRecordKey == recordKey &&
                                at.ViewName == viewName &&
                                at.Alarm.ApplicationVariable.VariableNo == variableNo &&
                                !actedOnTriggerIds.Contains(at.Id))
                            .Any();
                    }
                });
        }
    }
}
