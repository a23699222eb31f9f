/*
 * Entry point for notifications, wrapping the rules-violation processor and the email channel. The
 * check and send methods catch every exception, log it and report failure through their return
 * values, so callers never see a throw from them. The test method does not catch, so configuration
 * and SMTP errors reach its caller.
 */
using PELTENOR.Logging;
using PELTENOR.Notifications.Email;
using System;
using System.Collections.Generic;
using Models = PELTENOR.Data.Models;

namespace PELTENOR.Notifications
{
    public class NotificationClient
    {
        /// <summary>
        /// Logger for this class
        /// </summary>
        private static readonly QWLogger _logger = new QWLogger(typeof(NotificationClient));

        /// <summary>
        /// Checks if the notifications rules are enbaled
        /// </summary>
        public bool HasAnyNotificationEnabled()
        {
            try
            {
                _logger.LogInfo("[{name}] Checking if any notification rules are enabled.", nameof(HasAnyNotificationEnabled));

                
                return NotificationProcessorRulesViolation.HasAnyNotificationEnabled();
                
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "Error occured while checking if any notification rules are enabled.");
                // Any failure, such as an unreachable database, is reported the same as no rules
                // being enabled.
                return false;
            }
        }

        /// <summary>
        /// Sends a new Notification for a specific type
        /// </summary>
        public NotificationResult SendRulesViolationNotification(NotificationRulesViolation notificationInfo)
        {
            try
            {
                _logger.LogInfo("[{name}] Sending rules violation notification.", nameof(SendRulesViolationNotification));

                var notification = new NotificationProcessorRulesViolation(notificationInfo);
                // Success is false when the rule has no enabled email options or when email is
                // disabled in the server settings.
                return new NotificationResult() { Success = notification.SendNotification() };
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "[{name}] Error occured while sending notification", nameof(SendRulesViolationNotification));
                // Exceptions such as invalid addresses or SMTP errors become a failed result that
                // carries the exception message.
                return new NotificationResult() { Success = false, ErrorMessage = ex.Message };
            }
        }

        public void TestNotification(NotificationChannelTypes type, Dictionary<string, string> testConfig)
        {
            _logger.LogInfo("[{name}] Testing notification channel.", nameof(TestNotification));

            // Exceptions from Test, including missing dictionary keys or a failed send, reach the
            // caller unchanged.
            var email = new EmailNotificationChannel();
            email.Test(testConfig);
        }
    }
}
