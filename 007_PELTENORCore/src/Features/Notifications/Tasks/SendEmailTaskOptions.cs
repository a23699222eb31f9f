/*
 * Payload for the "email.send" topic. SendEmailTask copies each field onto an
 * EmailNotificationMessage, and Attachments holds file paths, starting as an empty list.
 */
using System.Collections.Generic;
using PELTENOR.Core.Infrastructure.Messaging;

namespace PELTENOR.Core.Features.Notifications.Tasks
{
	public class SendEmailTaskOptions : QWMessageTaskOptionsBase
	{
		public override string Topic => SendEmailQWMessage.TopicKey;
		public string FromAddress { get; set; }
		public string ToAddress { get; set; }
		public string? ReplyToAddress { get; set; }
		public string? CCAddress { get; set; }
		public string? BCCAddress { get; set; }
		public string Subject { get; set; }
		public string? TextBody { get; set; }
		public string? HTMLBody { get; set; }
		public List<string> Attachments { get; set; } = new List<string>();
	}
}
