/*
 * Connects a rule violation to the database-backed email processor. Each call loads the shared
 * configuration, opens its own database context, does its work, and disposes the context before
 * returning. No connection is kept between calls.
 */
using PELTENOR.Configurations.Options;
using PELTENOR.Data;
using PELTENOR.Logging;
using PELTENOR.Notifications.Email;
using System.Linq;

namespace PELTENOR.Notifications
{
    public class NotificationProcessorRulesViolation
    {
        private static readonly QWLogger _logger = new QWLogger(typeof(NotificationProcessorRulesViolation));

        private readonly NotificationRulesViolation _notification;

        public NotificationProcessorRulesViolation(NotificationRulesViolation notification)
        {
            _notification = notification;
        }

        public static bool HasAnyNotificationEnabled()
        {
            _logger.LogInfo("Checking if any notification rules are enabled.");

            var options = SharedConfigOptions.Create();
            using (var context = QWDbContextFactory.Create(options.Connections.QWDb, options.Connections.DbType, true))
            {
                // Returns true if at least one stored email rule is enabled; an empty table gives
                // false.
                return context.NotificationEmailRuleOptions.Where(r => r.Enabled == true).Any();
            }
        }

        public bool SendNotification()
        {
            _logger.LogInfo("Sending rules violation notification.");

            var options = SharedConfigOptions.Create();
            using (var context = QWDbContextFactory.Create(options.Connections.QWDb, options.Connections.DbType, true))
            {
                // The email processor works on this context, so it must finish sending before the
                // using block disposes it.
                return new NotificationProcessorRuleViolationEmail(context, _notification).SendNotification();
            }
        }
    }
}
