/*
 * Turns COM e-mail requests into queued messages. Each send builds SendEmailTaskOptions,
 * serializes them to compact JSON and enqueues the text under the options' topic on a new
 * QWMessageQueue. It returns the numeric message ID as a string that IsMessageInQueue can check
 * later. The enabled checks delegate to static notification task classes. The two direct
 * notification sends only log a warning and answer DISABLED, and the two record classes remain
 * only as their parameter types.
 */
using System;
using System.Runtime.InteropServices;
using System.Linq;

using System.Text.Json;

using QW.Logging;
using PELTENOR.Core.Infrastructure.Messaging;
using PELTENOR.Core.Features.Notifications.Tasks;
using PELTENOR.Core.Features.Alarms.Tasks;


namespace PELTENOR.Interop.Notifications
{
    [ComVisible(true)]
    [Guid("1D6AA781-59DB-4E77-96EB-B2AF6FC25BF0")]
    [ClassInterface(ClassInterfaceType.None)]
    public class QWNotificationClient : IQWNotificationClient
    {
        private static readonly QWLogger _logger = new QWLogger(typeof(QWNotificationClient));

        [DispId(2)]
        [ComVisible(true)]
        [Obsolete("Kept for backward compatibility. Use version without typo.")]
        public bool HasAnyNoticationEnabled()
        {
            // Delegates to the correctly named method, so dispatch IDs 2 and 6 always give the
            // same answer.
            return HasAnyNotificationEnabled();
        }

        [DispId(4)]
        [ComVisible(true)]
        [Obsolete("Kept for backward compatibility. Use version without typo.")]
        public bool HasAnyAlarmAcknowledgedNoticationEnabled()
        {
            // Same forwarding for dispatch IDs 4 and 7.
            return HasAnyAlarmAcknowledgedNotificationEnabled();
        }

        [DispId(5)]
        [ComVisible(true)]
        public string SendEmailNotification(string toAddress, string subject, string textBody, string htmlBody, string? fromAddress = null)
        {
            // A fresh queue object is created per call; the client keeps no queue state between
            // calls.
            var queue = new QWMessageQueue(null);

            // No address or body is validated here, so empty or null values pass into the payload
            // as given.
            var options = new SendEmailTaskOptions
            {
                ToAddress = toAddress,
                Subject = subject,
                TextBody = textBody,
                HTMLBody = htmlBody,
                FromAddress = fromAddress,
            };

            // Uses System.Text.Json default naming, so JSON property names match the options'
            // property names as declared, and null values are written as null.
            var payload = JsonSerializer.Serialize(options, new JsonSerializerOptions()
            {
                WriteIndented = false,
            });

            // The topic is read from the options object rather than passed in. The numeric ID goes
            // back to COM in its string form.
            var messageId = queue.Enqueue(options.Topic, payload);
            return messageId.ToString();
        }

        [DispId(8)]
        [ComVisible(true)]
        public string SendAdvancedEmailNotification(string toAddress, string subject, string textBody, string htmlBody,
            string? fromAddress = null, string? ccAddress = null, string? bccAddress = null, string? replyToAddress = null,
            string? attachment1 = null, string? attachment2 = null, string? attachment3 = null)
        {
            var queue = new QWMessageQueue(null);

            var options = new SendEmailTaskOptions
            {
                ToAddress = toAddress,
                Subject = subject,
                TextBody = textBody,
                HTMLBody = htmlBody,
                FromAddress = fromAddress,
                CCAddress = ccAddress,
                BCCAddress = bccAddress,
                ReplyToAddress = replyToAddress,
            };

            // Up to three attachments are added; each is skipped when null or empty and otherwise
            // appended in argument order. For example, setting only attachment2 gives a
            // one-element list.
            if (!string.IsNullOrEmpty(attachment1))
            {
                PrepareAttachment(options, attachment1);
            }
            if (!string.IsNullOrEmpty(attachment2))
            {
                PrepareAttachment(options, attachment2);
            }
            if (!string.IsNullOrEmpty(attachment3))
            {
                PrepareAttachment(options, attachment3);
            }

            // Same serialization as the plain send, now also carrying CC, BCC, reply-to and
            // attachments.
            var payload = JsonSerializer.Serialize(options, new JsonSerializerOptions()
            {
                WriteIndented = false,
            });

            var messageId = queue.Enqueue(options.Topic, payload);
            return messageId.ToString();
        }

        private static void PrepareAttachment(SendEmailTaskOptions options, string attachment)
        {
            // Repeats the callers' empty check, so the helper also skips null or empty values on
            // its own.
            if (string.IsNullOrEmpty(attachment))
            {
                return;
            }

            // Attachments are stored as the given strings, with no check here that a file exists.
            options.Attachments.Add(attachment);
        }

        [Obsolete("Notifications are now sent from a background task.")]
        [DispId(1)]
        [ComVisible(true)]
        public string SendRulesViolationNotification(QWNotificationRulesViolation notificationInfo)
        {
            // The argument is ignored; the call only logs a warning and returns a fixed marker
            // string.
            _logger.LogWarning("[{name}] Obsolete function called", nameof(SendRulesViolationNotification));
            return "DISABLED";
        }

        [Obsolete("Notifications are now sent from a background task.")]
        [DispId(3)]
        [ComVisible(true)]
        public string SendAlarmAcknowledgedNotification(QWNotificationAlarmAcknowledged notificationInfo)
        {
            _logger.LogWarning("[{name}] Obsolete function called", nameof(SendAlarmAcknowledgedNotification));
            return "DISABLED";
        }

        [DispId(6)]
        [ComVisible(true)]
        public bool HasAnyNotificationEnabled()
        {
            // Answered by the static RulesViolationNotification task class; this client holds no
            // settings of its own.
            return RulesViolationNotification.HasAnyNotificationEnabled();
        }

        [DispId(7)]
        [ComVisible(true)]
        public bool HasAnyAlarmAcknowledgedNotificationEnabled()
        {
            return AlarmAcknowledgedNotification.HasAnyNotificationEnabled();
        }

        [DispId(9)]
        public bool IsMessageInQueue(string messageId)
        {
            try
            {
                var queue = new QWMessageQueue(null);

                // The TryParse result is not checked, so an ID that does not parse becomes 0 and
                // that value is looked up. For example, "abc" queries ID 0.
                long.TryParse(messageId, out long id);

                return queue.IsMessageInQueue(id);
            }
            catch (Exception ex)
            {
                // Any failure, including constructing the queue, is logged and reported as not in
                // the queue, so false can mean either absent or unknown.
                _logger.LogError(ex, "[{name}] Failed to check if message with Id '{messageId}' is in queue", nameof(IsMessageInQueue), messageId);
                return false;
            }
        }
    }


    /// <summary>
    /// A plain property bag used only as the parameter type of the obsolete alarm-acknowledged
    /// send. Its string properties have no initializers, so they start as null.
    /// </summary>
    [Obsolete("Notifications are now sent from a background task.")]
    [ComVisible(true)]
    [Guid("EE1E7A5C-F98A-42AC-BD66-175471794465")]
    [ClassInterface(ClassInterfaceType.None)]
    public class QWNotificationAlarmAcknowledged : IQWNotificationAlarmAcknowledged
    {
        public string RuleIdentifier { get; set; }
        public string RuleDescription { get; set; }
        public string ApplicationFilePath { get; set; }
        public string ApplicationTitle { get; set; }
        public string ViewName { get; set; }
        public string VariableName { get; set; }
        public string VariableNo { get; set; }
        public string VariablePosition { get; set; }
        public string Value { get; set; }
        public string RecordDate { get; set; }
        public string RecordTime { get; set; }
        public string UserName { get; set; }
        public string USL { get; set; }
        public string UCL { get; set; }
        public string UWL { get; set; }
        public string TGT { get; set; }
        public string LWL { get; set; }
        public string LSL { get; set; }
        public string LCL { get; set; }
    }

    /// <summary>
    /// The matching property bag for the obsolete rules-violation send; every property also starts
    /// as null.
    /// </summary>
    [Obsolete("Notifications are now sent from a background task.")]
    [ComVisible(true)]
    [Guid("114DF92B-C245-474B-991D-EFEA16E05DF3")]
    [ClassInterface(ClassInterfaceType.None)]
    public class QWNotificationRulesViolation : IQWNotificationRulesViolation
    {
        public string RuleIdentifier { get; set; }
        public string RuleDescription { get; set; }
        public string ApplicationFilePath { get; set; }
        public string ApplicationTitle { get; set; }
        public string ViewName { get; set; }
        public string VariableName { get; set; }
        public string VariableNo { get; set; }
        public string VariablePosition { get; set; }
        public string Value { get; set; }
        public string RecordDate { get; set; }
        public string RecordTime { get; set; }
        public string UserName { get; set; }
        public string USL { get; set; }
        public string UCL { get; set; }
        public string UWL { get; set; }
        public string TGT { get; set; }
        public string LWL { get; set; }
        public string LSL { get; set; }
        public string LCL { get; set; }
    }
}
