using System.Collections.Generic;

namespace PELTENOR.Core.Features.Notifications.Tasks
{
	/// <summary>
	/// Defines email notification
	/// </summary>
	public class EmailNotificationMessage
	{
		public string ToAddress { get; set; }
		/// <summary>
		/// Sender email address (optional - default sender address is used if this is not provided).
		/// </summary>
		public string FromAddress { get; set; }
		/// <summary>
		/// Email address to respond to (optional - fromAddress will be used if this is not provided).
		/// </summary>
		public string ReplyToAddress { get; set; }
		/// <summary>
		/// Email address to copy to (optional)
		/// </summary>
		public string CCAddress { get; set; }
		/// <summary>
		/// Email address to hide from standard recipients (optional).
		/// </summary>
		public string BCCAddress { get; set; }
		public string Subject { get; set; }
		/// <summary>
		/// Body of email to send if not using HTML format (optional if content is in HTML).
		/// </summary>
		public string TextBody { get; set; }
		/// <summary>
		/// Body of email in HTML format (optional - textBody will be used if this is not provided).
		/// </summary>
		public string HTMLBody { get; set; }
		/// <summary>
		/// Full file paths of file attachments.
		/// </summary>
		public List<string> Attachments { get; set; } = new List<string>();
	}
}
