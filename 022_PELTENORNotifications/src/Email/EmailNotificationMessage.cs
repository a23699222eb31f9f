/*
 * Plain data carrier for one email: recipients, sender, subject, text and HTML bodies.
 */
namespace PELTENOR.Notifications.Email
{
    public class EmailNotificationMessage
    {
        public string ToAddress { get; set; }
        public string FromAddress { get; set; }
        public string Subject { get; set; }
        public string TextBody { get; set; }
        public string HTMLBody { get; set; }
    }
}
