/*
 * Handles messages on the topic "email.send" by running a SendEmailTask with the received options
 * and discarding the returned task.
 */
using PELTENOR.Core.Infrastructure.Messaging;

namespace PELTENOR.Core.Features.Notifications.Tasks
{
	public class SendEmailQWMessage : QWMessageHandlerBase<SendEmailTaskOptions>
	{
		public const string TopicKey = "email.send";

		public override string Topic => TopicKey;

		protected override void Handle(SendEmailTaskOptions options)
		{
			var task = new SendEmailTask(options);
			_ = task.Execute();
		}
	}
}
