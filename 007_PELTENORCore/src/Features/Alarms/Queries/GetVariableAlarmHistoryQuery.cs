/*
 * Reads the alarm trigger actions stored in one application's database for a view and returns them
 * as flat rows. Both public queries pass a filter to Get. Get adds the view condition, the
 * caller's filter, newest-first order and an optional Take, then projects each action with its
 * trigger's and alarm's data in a single query. Each call opens and disposes its own no-tracking
 * context and is timed through ExecutionTimer.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.EntityFrameworkCore;
using PELTENOR.Core.Data;
using PELTENOR.Data;
using PELTENOR.Data.ApplicationModels;
using PELTENOR.Logging;

namespace PELTENOR.Core.Features.Alarms.Queries
{
    /// <summary>
    /// The alarm history of one view: one row per action (trigger, comment, acknowledgement, clear, ...) of its alarm
    /// triggers, newest first, cleared triggers included.
    /// </summary>
    public sealed class GetVariableAlarmHistoryQuery
    {
        private readonly string _connectionString;
        private readonly QWLogger _timingLogger = new QWLogger(typeof(GetVariableAlarmHistoryQuery), true);

        public GetVariableAlarmHistoryQuery(string qwApplicationFilePath)
        {
            // The connection string is built once, when the query is created; each call then opens
            // its own context with it.
            _connectionString = QWApplicationDbContext.BuildConnectionString(qwApplicationFilePath);
        }

        /// <summary>
        /// The actions of one variable's triggers, created after CreatedAfterUtc and before CreatedBeforeUtc when given,
        /// at most Take of them.
        /// </summary>
        public IReadOnlyList<GetVariableAlarmHistoryResponse> GetForVariable(GetVariableAlarmHistoryForVariableRequest request)
        {
            return Get(nameof(GetForVariable), request.ViewName, request.Take, actions =>
            {
                // Both date bounds are strict, so an action created exactly at a bound is left
                // out.
                actions = actions.Where(a => a.AlarmTrigger.Alarm.ApplicationVariable.VariableNo == request.VariableNo);
                if (request.CreatedAfterUtc != null)
                    actions = actions.Where(a => a.CreatedAtUtc > request.CreatedAfterUtc.Value);
                if (request.CreatedBeforeUtc != null)
                    actions = actions.Where(a => a.CreatedAtUtc < request.CreatedBeforeUtc.Value);
                return actions;
            });
        }

        /// <summary>
        /// The actions of the triggers on the logsheet records from StartRecordKey to EndRecordKey (both included).
        /// </summary>
        public IReadOnlyList<GetVariableAlarmHistoryResponse> GetForLogsheetRecords(GetVariableAlarmHistoryForLogsheetRecordsRequest request)
        {
            // A null take means no limit, so every action in the key range is returned.
            return Get(nameof(GetForLogsheetRecords), request.ViewName, null, actions => actions.Where(a =>
                a.AlarmTrigger.LogsheetRecordKey >= request.StartRecordKey && a.AlarmTrigger.LogsheetRecordKey <= request.EndRecordKey));
        }

        private IReadOnlyList<GetVariableAlarmHistoryResponse> Get(string name, string viewName, int? take,
            Func<IQueryable<AlarmTriggerAction>, IQueryable<AlarmTriggerAction>> filter)
        {
            return new ExecutionTimer(_timingLogger, name).Using(logger =>
            {
                using var context = QWDbContextFactory.CreateApplication(_connectionString, true, true);
                // The enum name is computed outside the query so the Type column is compared with
                // a plain string.
                string acknowledge = AlarmTriggerActionTypes.Acknowledge.ToString();

                // The view condition is applied first, then the caller's filter, then the
                // ordering; Take comes after the ordering, so it keeps the newest actions.
                IQueryable<AlarmTriggerAction> actions = filter(context.AlarmTriggerActions.AsNoTracking()
                        .Where(a => a.AlarmTrigger.ViewName == viewName))
                    .OrderByDescending(a => a.CreatedAtUtc);
                if (take != null)
                    actions = actions.Take(take.Value);

                // AcknowledgedBy comes from the latest Acknowledge action of the same trigger,
                // whatever action the row is for; it is null when there is none.
                return actions.Select(a => new GetVariableAlarmHistoryResponse
                {
                    VariableNo = a.AlarmTrigger.Alarm.ApplicationVariable.VariableNo,
                    AlarmTriggerId = a.AlarmTriggerId,
                    RuleName = a.AlarmTrigger.Alarm.RuleName,
                    CreatedAtUtc = a.CreatedAtUtc,
                    CreatedBy = a.CreatedBy,
                    ActionType = a.Type,
                    ActionValue = a.Value,
                    RequireAcknowledgement = a.AlarmTrigger.RequireAcknowledgement,
                    LogsheetRecordKey = a.AlarmTrigger.LogsheetRecordKey,
                    LastValue = a.AlarmTrigger.LastValue,
                    AppSchemaVersion = a.AppSchemaVersion,
                    AcknowledgedBy = a.AlarmTrigger.AlarmTriggerActions.Where(x => x.Type == acknowledge)
                        .OrderByDescending(x => x.CreatedAtUtc).Select(x => x.AcknowledgedBy).FirstOrDefault()
                }).ToList();
            });
        }
    }
}
