/*
 * Sends one email over SMTP with MailKit and MimeKit. Callers either pass a message and use server
 * settings that are loaded once per instance, or go through Test and supply both the server
 * settings and the message as a string dictionary. Both routes end in the private SendNotification
 * overload. It checks the addresses, builds a MIME message with text and HTML parts, picks the TLS
 * mode from the port, then connects, authenticates if a username is set, sends and disconnects.
 * Null or disabled settings yield false, while bad addresses and SMTP failures come back as
 * exceptions.
 */
using MailKit.Net.Smtp;
using MailKit.Security;
using MimeKit;
using PELTENOR.Configurations.Options;
using PELTENOR.Logging;
using System;
using System.Collections.Generic;
using System.Net.Security;

namespace PELTENOR.Notifications.Email
{
    public class EmailNotificationChannel
    {
        private readonly QWLogger _logger = new QWLogger(typeof(EmailNotificationChannel));

        /// <summary>
        /// Ports 25 and 587 start in plain text and are upgraded with STARTTLS, so they get an
        /// explicit STARTTLS mode below; any other port is left to MailKit's Auto mode.
        /// </summary>
        private const int SMTP_CLEARTEXT_PORT = 25;
        private const int SMTP_SUBMISSION_PORT = 587;

        /// <summary>
        /// Cached server settings, filled on the first read of ServerOptions and reused for every
        /// later send through this instance.
        /// </summary>
        private EmailServerOptions _options;
        private EmailServerOptions ServerOptions
        {
            get
            {
                if (_options == null)
                {
                    _options = EmailServerOptions.Create();
                }
                return _options;
            }
        }

        public bool SendNotification(EmailNotificationMessage notification)
        {
            _logger.LogInfo("[{name}] Sending email notification.", nameof(SendNotification));

            // Returns false when the loaded settings are null or disabled; otherwise it returns
            // true after a successful send, and failures are thrown.
            return SendNotification(notification, ServerOptions);

        }

        public void Test(Dictionary<string, string> testInfo)
        {
            _logger.LogInfo("[{name}] Testing email notification channel.", nameof(Test));

            // Every key read here must be present or the indexer throws KeyNotFoundException, and
            // Port must parse as an integer. IgnoreCertificateErrors is true only for the text
            // "true" in any letter case. Enabled is forced on, so a test runs even when the stored
            // settings are switched off.
            var serverOptions = new EmailServerOptions()
            {
                ServerAddress = testInfo["ServerAddress"],
                Port = int.Parse(testInfo["Port"]),
                Username = testInfo["Username"],
                Password = testInfo["Password"],
                Enabled = true,
                IgnoreCertificateErrors = testInfo["IgnoreCertificateErrors"].ToLower() == "true",
            };

            var emailMessage = new EmailNotificationMessage()
            {
                ToAddress = testInfo["ToAddress"],
                FromAddress = testInfo["FromAddress"],
                Subject = testInfo["Subject"],
                TextBody = testInfo["TextBody"],
                HTMLBody = testInfo["HtmlBody"],
            };


            if (!SendNotification(emailMessage, serverOptions))
            {
                throw new InvalidOperationException("Email notifications are not enabled");
            }

        }

        private bool SendNotification(EmailNotificationMessage message, EmailServerOptions serverOptions)
        {
            if (serverOptions == null || !serverOptions.Enabled)
            {
                _logger.LogWarning("[{name}] Email notifications are globally turned off.", nameof(SendNotification));
                return false;
            }

            // A blank FromAddress falls back to the configured default sender; for example, a
            // message with FromAddress "" is sent from serverOptions.DefautlFromAddress.
            var fromAddress = string.IsNullOrWhiteSpace(message.FromAddress) ? serverOptions.DefautlFromAddress : message.FromAddress;
            if (!MailboxAddress.TryParse(fromAddress, out MailboxAddress from))
            {
                _logger.LogWarning("[{name}] Invalid FROM email address. {From}", nameof(SendNotification), fromAddress);
                throw new ArgumentException("Invalid FROM email address.");
            }

            // ToAddress may hold several recipients, and every parsed one is added to the To list.
            if (!InternetAddressList.TryParse(message.ToAddress, out InternetAddressList targets))
            {
                _logger.LogWarning("[{name}] Invalid TO email address. {To}", nameof(SendNotification), message.ToAddress);
                throw new ArgumentException("Invalid TO email address.");
            }

            var emailMessage = new MimeMessage();

            emailMessage.From.Add(from);
            emailMessage.To.AddRange(targets);
            emailMessage.Subject = message.Subject;

            // When no HTML body is given, the text body is reused as the HTML part, so a text-only
            // message still gets an HTML alternative with the same content.
            var builder = new BodyBuilder
            {
                TextBody = message.TextBody,
                HtmlBody = string.IsNullOrEmpty(message.HTMLBody) ? message.TextBody : message.HTMLBody,
            };

            emailMessage.Body = builder.ToMessageBody();

            try
            {
                using (var client = new SmtpClient())
                {
                    _logger.LogInfo("[{name}] Connecting to {ServerAddress}:{Port}.", nameof(SendNotification), serverOptions.ServerAddress, serverOptions.Port);

                    // For example, port 587 with a username gives StartTls, which requires the
                    // server to offer STARTTLS. Port 587 without a username gives
                    // StartTlsWhenAvailable, and port 465 stays on Auto.
                    SecureSocketOptions socketOptions = SecureSocketOptions.Auto;
                    if (serverOptions.Port == SMTP_CLEARTEXT_PORT || serverOptions.Port == SMTP_SUBMISSION_PORT)
                    {
                        socketOptions = string.IsNullOrWhiteSpace(serverOptions.Username) ? SecureSocketOptions.StartTlsWhenAvailable : SecureSocketOptions.StartTls;
                    }

                    // These settings must be applied before Connect because the TLS handshake
                    // happens during connection; the callback accepts every certificate.
                    if (serverOptions.IgnoreCertificateErrors)
                    {
                        client.CheckCertificateRevocation = false;
                        client.ServerCertificateValidationCallback = (s, c, h, e) => { return true; };
                    }

                    client.Connect(serverOptions.ServerAddress, serverOptions.Port, socketOptions);


                    // Authentication is skipped when no username is set, which matches the
                    // optional STARTTLS choice made above for that case.
                    if (!string.IsNullOrWhiteSpace(serverOptions.Username))
                    {
                        client.Authenticate(serverOptions.Username, serverOptions.Password);
                    }

                    client.Send(emailMessage);
                    // Disconnect(true) sends QUIT before closing, and the using block disposes the
                    // client even when an earlier step throws.
                    client.Disconnect(true);
                }
            }
            catch (Exception ex)
            {
                // The error is logged and rethrown with its original stack, so a transport failure
                // never shows up as a false return.
                _logger.LogError(ex, "[{name}] Error occured sending email message", nameof(SendNotification));
                throw;
            }

            return true;
        }
    }
}
