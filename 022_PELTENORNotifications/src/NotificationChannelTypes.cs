/*
 * Notification channel kinds; Email is the only member.
 */
namespace PELTENOR.Notifications
{
    public enum NotificationChannelTypes : int
    {
        Email = 0
    }
}
