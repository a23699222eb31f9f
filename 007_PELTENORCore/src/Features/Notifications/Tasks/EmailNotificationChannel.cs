/*
 * Builds and sends SMTP email with MailKit, from either an EmailNotificationMessage or a
 * dictionary of string fields. Both public Send overloads run inside an ExecutionTimer and lead
 * into the private Send. That method checks the addresses, builds the MIME body with inline images
 * and attachments, then connects, authenticates and delivers. Server settings come from
 * EmailServerOptions.Create, loaded once per instance, and the dictionary overload overrides them
 * field by field. Bad addresses throw ArgumentException, SMTP errors are logged and rethrown, and
 * disabled sending returns false.
 */
using System;
using System.Collections.Generic;
using MailKit.Net.Smtp;
using MailKit.Security;
using MimeKit;
using PELTENOR.Core.Configuration.Options;
using PELTENOR.Logging;
using System.IO;
using System.Net.Security;
using System.Security.Cryptography.X509Certificates;
using System.Text.RegularExpressions;

namespace PELTENOR.Core.Features.Notifications.Tasks
{
	public class EmailNotificationChannel
	{
		/// <summary>
		/// On this port and the next, the connection uses STARTTLS instead of being left to
		/// SecureSocketOptions.Auto.
		/// </summary>
		private const int SMTP_CLEARTEXT_PORT = 25;
		private const int SMTP_SUBMISSION_PORT = 587;

		/// <summary>
		/// Matches markers such as [CID:C:\img\logo.png], ignoring case. The path group takes
		/// everything up to the first closing bracket.
		/// </summary>
		private static readonly Regex InlineImageToken = new Regex(@"\[CID:(?<path>[^\]]+)\]", RegexOptions.IgnoreCase | RegexOptions.Compiled);
		private static readonly QWLogger _logger = new QWLogger(typeof(EmailNotificationChannel));
		private static readonly QWLogger _timingLogger = new QWLogger(typeof(EmailNotificationChannel), performanceLogging: true);

		/// <summary>
		/// Filled on the first read of ServerOptions and reused for this instance's lifetime, so
		/// configuration changes made after that are not seen by this instance.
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

		/// <summary>
		/// Sends with the configured server options. The bool from the private overload is passed
		/// back through the timer's Using.
		/// </summary>
		public bool Send(EmailNotificationMessage notification)
		{
			return new ExecutionTimer(_timingLogger, nameof(Send)).Using(logger =>
			{
				return Send(notification, ServerOptions);
			});
		}

		/// <summary>
		/// Needs the keys Port, ServerAddress, Username, Password, IgnoreCertificateErrors,
		/// ToAddress, FromAddress, Subject, TextBody and HtmlBody; if one is missing, the
		/// dictionary indexer throws KeyNotFoundException. ReplyToAddress, CCAddress and BCCAddress
		/// may be absent. The send result is discarded.
		/// </summary>
		public void Send(Dictionary<string, string> sendInfo)
		{
			new ExecutionTimer(_timingLogger, nameof(Send)).Using(logger =>
			{
				// A blank or non-numeric Port leaves port at 0, which the fallback below replaces.
				// For example, "abc" gives 0, and 0 becomes ServerOptions.Port.
				int.TryParse(sendInfo["Port"], out int port);
				var options = new EmailServerOptions
				{
					ServerAddress = sendInfo["ServerAddress"],
					Port = port,
					Username = sendInfo["Username"],
					Password = sendInfo["Password"],
					Enabled = true
				};

				// Each blank field falls back to the configured value. Enabled is set to true
				// above, so this overload sends even when the configured options have sending
				// disabled.
				options.ServerAddress = string.IsNullOrWhiteSpace(options.ServerAddress) ? ServerOptions.ServerAddress : options.ServerAddress;
				options.Port = options.Port == 0 ? ServerOptions.Port : options.Port;
				options.Username = string.IsNullOrWhiteSpace(options.Username) ? ServerOptions.Username : options.Username;
				options.Password = string.IsNullOrWhiteSpace(options.Password) ? ServerOptions.Password : options.Password;
				// Only "true" in any letter case gives true; a value such as "yes" gives false. A
				// blank value uses the configured setting.
				options.IgnoreCertificateErrors = string.IsNullOrWhiteSpace(sendInfo["IgnoreCertificateErrors"])
					? ServerOptions.IgnoreCertificateErrors
					: sendInfo["IgnoreCertificateErrors"].ToLower() == "true";

				var notification = new EmailNotificationMessage
				{
					ToAddress = sendInfo["ToAddress"],
					FromAddress = sendInfo["FromAddress"],
					Subject = sendInfo["Subject"],
					TextBody = sendInfo["TextBody"],
					HTMLBody = sendInfo["HtmlBody"],
					ReplyToAddress = sendInfo.ContainsKey("ReplyToAddress") ? sendInfo["ReplyToAddress"] : null,
					CCAddress = sendInfo.ContainsKey("CCAddress") ? sendInfo["CCAddress"] : null,
					BCCAddress = sendInfo.ContainsKey("BCCAddress") ? sendInfo["BCCAddress"] : null
				};

				Send(notification, options);
			});
		}

		/// <summary>
		/// All address checks run before any network work, so a bad address throws
		/// ArgumentException without connecting. A null or disabled options object returns false
		/// before any checks.
		/// </summary>
		private bool Send(EmailNotificationMessage message, EmailServerOptions serverOptions)
		{
			//sending is disabled in configuration, we return false
			if (serverOptions == null || !serverOptions.Enabled)
			{
				_logger.LogWarning("[{name}] Email notifications are globally turned off.", nameof(Send));
				return false;
			}

			// FROM
			var fromValue = string.IsNullOrWhiteSpace(message.FromAddress) ? serverOptions.DefaultFromAddress : message.FromAddress;
			// A blank From falls back to DefaultFromAddress, and that value must still parse.
			if (!MailboxAddress.TryParse(fromValue, out var from))
			{
				_logger.LogWarning("[{name}] Invalid FROM email address. {From}", nameof(Send), fromValue);
				throw new ArgumentException($"Invalid FROM email address. '{fromValue}'");
			}

			// REPLY-TO (optional)
			MailboxAddress? replyAddress = null;
			// Reply-To is parsed only when it is not blank, and TryParse fills replyAddress
			// through its out parameter.
			if (!string.IsNullOrWhiteSpace(message.ReplyToAddress) && !MailboxAddress.TryParse(message.ReplyToAddress, out replyAddress))
			{
				_logger.LogWarning("[{name}] Invalid REPLY-TO email address. {ReplyTo}", nameof(Send), message.ReplyToAddress);
				throw new ArgumentException($"Invalid REPLY-TO email address. '{message.ReplyToAddress}'");
			}

			// TO (required) - allow multiple comma/semicolon separated addresses
			if (string.IsNullOrWhiteSpace(message.ToAddress) || !InternetAddressList.TryParse(message.ToAddress, out var toList) || toList.Count == 0)
			{
				_logger.LogWarning("[{name}] Invalid TO email address. {To}", nameof(Send), message.ToAddress);
				throw new ArgumentException($"Invalid TO email address. '{message.ToAddress}'");
			}

			// CC (optional)
			InternetAddressList ccList = null;
			if (!string.IsNullOrWhiteSpace(message.CCAddress) && !InternetAddressList.TryParse(message.CCAddress, out ccList))
			{
				_logger.LogWarning("[{name}] Invalid CC email address. {CC}", nameof(Send), message.CCAddress);
				throw new ArgumentException($"Invalid CC email address. '{message.CCAddress}'");
			}

			// BCC (optional)
			InternetAddressList bccList = null;
			if (!string.IsNullOrWhiteSpace(message.BCCAddress) && !InternetAddressList.TryParse(message.BCCAddress, out bccList))
			{
				_logger.LogWarning("[{name}] Invalid BCC email address. {BCC}", nameof(Send), message.BCCAddress);
				throw new ArgumentException($"Invalid BCC email address. '{message.BCCAddress}'");
			}

			// The message is disposed once this block ends, whether the send succeeded or threw.
			using (var mimeMessage = new MimeMessage())
			{
				mimeMessage.From.Add(from);
				mimeMessage.To.AddRange(toList);
				mimeMessage.Subject = message.Subject;

				if (replyAddress != null)
					mimeMessage.ReplyTo.Add(replyAddress);
				if (ccList != null)
					mimeMessage.Cc.AddRange(ccList);
				if (bccList != null)
					mimeMessage.Bcc.AddRange(bccList);

				// A blank HTML body becomes null, so the inline image pass below is skipped.
				var htmlBody = string.IsNullOrWhiteSpace(message.HTMLBody) ? null : message.HTMLBody;

				var bodyBuilder = new BodyBuilder
				{
					TextBody = string.IsNullOrWhiteSpace(message.TextBody) ? null : message.TextBody,
					HtmlBody = message.TextBody
				};

				// ResolveInlineImages registers linked resources on this same builder, so they
				// become part of the body built below.
				if (htmlBody != null)
				{
					bodyBuilder.HtmlBody = ResolveInlineImages(bodyBuilder, htmlBody);
				}

				// Attach files (logs and skips non-existing files)
				if (message.Attachments != null && message.Attachments.Count > 0)
				{
					// A missing file is logged and skipped. A file that exists but fails to attach
					// ends the send by rethrowing.
					foreach (var path in message.Attachments)
					{
						if (!File.Exists(path))
						{
							_logger.LogError("[{name}] Attachment file does not exist and will not be added: {AttachmentPath}", nameof(Send), path);
							continue;
						}

						try
						{
							bodyBuilder.Attachments.Add(path);
						}
						catch (Exception ex)
						{
							_logger.LogError(ex, "[{name}] Failed to add attachment: {AttachmentPath}", nameof(Send), path);
							throw;
						}
					}
				}

				// Must run after all attachments and inline images are on the builder, since it
				// merges text, HTML, linked resources and attachments into one body.
				mimeMessage.Body = bodyBuilder.ToMessageBody();

				try
				{
					using (var client = new SmtpClient())
					{
						_logger.LogInfo("[{name}] Connecting to {ServerAddress}:{Port}.", nameof(Send), serverOptions.ServerAddress, serverOptions.Port);

						// With Auto, MailKit uses SSL on port 465 and otherwise STARTTLS when the
						// server offers it.
						var options = SecureSocketOptions.Auto;

						if (serverOptions.Port == SMTP_CLEARTEXT_PORT || serverOptions.Port == SMTP_SUBMISSION_PORT)
						{
							// Without a username, STARTTLS is used only if offered. With a
							// username it is required, so on port 587 with a username the connect
							// fails if the server lacks STARTTLS.
							options = string.IsNullOrWhiteSpace(serverOptions.Username) ? SecureSocketOptions.StartTlsWhenAvailable : SecureSocketOptions.StartTls;
						}

						if (serverOptions.IgnoreCertificateErrors)
						{
							// With this option on, revocation checks are turned off and the
							// callback accepts every server certificate.
							client.CheckCertificateRevocation = false;
							client.ServerCertificateValidationCallback = (s, c, h, e) => true;
						}

						client.Connect(serverOptions.ServerAddress, serverOptions.Port, options);

						// Authentication happens only when a username is set; the password may be
						// blank.
						if (!string.IsNullOrWhiteSpace(serverOptions.Username))
						{
							client.Authenticate(serverOptions.Username, serverOptions.Password);
						}

						client.Send(mimeMessage);
						client.Disconnect(true);
					}

					// Reached only after the send and the disconnect both complete.
					return true;
				}
				catch (Exception ex)
				{
					// Connect, authentication and send errors are logged here and rethrown to the
					// caller. Address errors thrown earlier are logged where they are thrown.
					_logger.LogError(ex, "[{name}] Error occurred sending email message.", nameof(Send));
					throw;
				}
			}
		}

		/// <summary>
		/// Detects file path markers ([CID:...]) in the HTML body, registers inline images, and replaces them with cid references.
		/// </summary>
		private static string ResolveInlineImages(BodyBuilder bodyBuilder, string htmlBody)
		{
			// Returns empty or null HTML unchanged, with no resources added.
			if (string.IsNullOrEmpty(htmlBody))
			{
				return htmlBody;
			}

			// Keys ignore case, so repeated markers for the same path share one linked resource
			// and one content id.
			var contentIds = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

			return InlineImageToken.Replace(htmlBody, match =>
			{
				// For example, "[CID: c:\a.png ]" gives the path "c:\a.png".
				var path = match.Groups["path"].Value.Trim();

				if (!File.Exists(path))
				{
					_logger.LogError("[{name}] Inline image file does not exist or cannot be accessed and will not be added: {ImagePath}", nameof(ResolveInlineImages), path);
					// The whole marker is replaced with an empty string, so src="[CID:x]" becomes
					// src="".
					return string.Empty;
				}

				if (!contentIds.TryGetValue(path, out var contentId))
				{
					try
					{
						// The "N" format gives 32 hex digits with no hyphens.
						contentId = Guid.NewGuid().ToString("N");
						bodyBuilder.LinkedResources.Add(path).ContentId = contentId;
						// The id is stored only after the resource is added. A path that fails is
						// therefore tried again, and logged again, at its next marker.
						contentIds.Add(path, contentId);
					}
					catch (Exception ex)
					{
						_logger.LogError(ex, "[{name}] Failed to add inline image and it will be omitted: {ImagePath}", nameof(ResolveInlineImages), path);
						return string.Empty;
					}
				}

				// Replaces the marker, so <img src="[CID:a.png]"> points at the linked resource
				// through "cid:" followed by the id.
				return $"cid:{contentId}";
			});
		}
	}
}
