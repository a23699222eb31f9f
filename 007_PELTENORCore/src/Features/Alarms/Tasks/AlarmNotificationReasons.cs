/*
 * Reasons for sending an alarm notification: a rule was violated or an alarm was acknowledged.
 */
using System.Text.Json;
using Dapper;
using PELTENOR.Core.Infrastructure.Messaging;
using PELTENOR.Data;
using PELTENOR.Logging;
using PELTENOR.Shared;

namespace PELTENOR.Core.Features.Alarms.Tasks
{
    public enum AlarmNotificationReasons
    {
        RuleViolation,
        AlarmAcknowledged
    }
}
