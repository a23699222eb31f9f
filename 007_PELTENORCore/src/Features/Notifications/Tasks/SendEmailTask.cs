/*
 * Maps SendEmailTaskOptions onto an EmailNotificationMessage and sends it through a new
 * EmailNotificationChannel, timed by an ExecutionTimer. All the work happens inside Execute, and
 * every exception is logged and swallowed, so the returned Task is already complete and never
 * faulted.
 */
using System;
using System.Threading.Tasks;
using PELTENOR.Logging;

namespace PELTENOR.Core.Features.Notifications.Tasks
{
	public class SendEmailTask
	{
		private static readonly QWLogger _logger = new QWLogger(typeof(SendEmailTask));
		private static readonly QWLogger _timingLogger = new QWLogger(typeof(SendEmailTask), performanceLogging: true);

		private readonly SendEmailTaskOptions _options;

		public SendEmailTask(SendEmailTaskOptions options)
		{
			_options = options;
		}

		public Task Execute()
		{
			new ExecutionTimer(_timingLogger, nameof(Execute)).Using(new Action<ExecutionTimer>(delegate (ExecutionTimer logger)
			{
				try
				{
					var emailService = new EmailNotificationChannel();
					var message = new EmailNotificationMessage
					{
						FromAddress = _options.FromAddress,
						ToAddress = _options.ToAddress,
						Subject = _options.Subject,
						TextBody = _options.TextBody,
						HTMLBody = _options.HTMLBody,
						ReplyToAddress = _options.ReplyToAddress,
						CCAddress = _options.CCAddress,
						BCCAddress = _options.BCCAddress
					};

					// The message starts with an empty list, so null or empty option attachments
					// leave it empty.
					if (_options.Attachments != null && _options.Attachments.Count > 0)
					{
						message.Attachments.AddRange(_options.Attachments);
					}

					// This is false only when the server options are null or sending is disabled;
					// address and SMTP problems throw instead.
					var sendResult = emailService.Send(message);
					//sendResult is false when emailing is disabled globally
					if (sendResult == true)
					{
						_logger.LogInfo("[{name}] Email sent successfully to {to}.", nameof(Execute), _options.ToAddress);
					}
					else
					{
						_logger.LogWarning("[{name}] Email notification was not sent. Emails disabled globally, check configuration.", nameof(Execute));
					}
				}
				catch (Exception ex)
				{
					// Errors are logged and not rethrown, so callers cannot tell a failed send
					// from a successful one.
					_logger.LogError(ex, "[{name}] Error sending email notification.", nameof(Execute));
				}
			}));

			return Task.CompletedTask;
		}
	}
}
