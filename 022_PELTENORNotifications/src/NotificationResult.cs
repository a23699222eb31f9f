/*
 * Outcome of a send: a success flag, plus the exception message on failure.
 */
namespace PELTENOR.Notifications
{
    public class NotificationResult
    {
        public bool Success { get; set; }
        public string ErrorMessage { get; set; }
    }

}
