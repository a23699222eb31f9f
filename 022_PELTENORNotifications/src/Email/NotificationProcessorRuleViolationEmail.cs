/*
 * Turns a rule violation into an email using per-rule settings stored in the database. The caller
 * supplies an open database context and the violation. SendNotification reads the rule's email
 * options, fills the subject and bodies from its templates, and hands the message to
 * EmailNotificationChannel.
 */
using MailKit.Net.Smtp;
using MailKit.Security;
using MimeKit;
using PELTENOR.Configurations.Options;
using PELTENOR.Data;
using PELTENOR.Logging;

namespace PELTENOR.Notifications.Email
{
    public class NotificationProcessorRuleViolationEmail
    {
        private readonly QWLogger _logger = new QWLogger(typeof(NotificationProcessorRuleViolationEmail));

        private readonly NotificationRulesViolation _notification;

        /// <summary>
        /// This class does not own the context; its creator opens and disposes it, so it must stay
        /// open until SendNotification returns.
        /// </summary>
        private readonly QWDbContext _context;

        public NotificationProcessorRuleViolationEmail(QWDbContext context, NotificationRulesViolation notification)
        {
            _context = context;
            _notification = notification;
        }

        public bool SendNotification()
        {
            _logger.LogInfo("[{name}] Sending rules violation notification for {Rule}.", nameof(SendNotification), _notification.RuleIdentifier);

            // Options are looked up by the rule identifier; a missing row and a disabled row both
            // yield false, and nothing is sent.
            var options = _context.NotificationEmailRuleOptions.Find(_notification.RuleIdentifier);

            if (options == null || !options.Enabled)
            {
                _logger.LogWarning("[{name}] Email notification rule is not enabled for {Rule}.", nameof(SendNotification), _notification.RuleIdentifier);
                return false;
            }

            // Only the HTML template is filled with HTML-encoded values; the subject and text body
            // receive the values unchanged.
            EmailNotificationMessage email = new EmailNotificationMessage()
            {
                ToAddress = options.ToAddress,
                FromAddress = options.FromAddress,
                Subject = _notification.ParseNotificationText(options.Subject),
                TextBody = _notification.ParseNotificationText(options.TextTemplate),
                HTMLBody = _notification.ParseNotificationText(options.HTMLTemplate, true),
            };

            EmailNotificationChannel emailChannel = new EmailNotificationChannel();
            return emailChannel.SendNotification(email);
        }
    }
}
