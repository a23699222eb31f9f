/*
 * Declares the late-bound COM notification contract. It covers two obsolete send methods that take
 * the record classes, two misspelled enabled checks kept beside correctly spelled ones, a plain
 * and an advanced e-mail send, and a queue lookup by message ID. Dispatch IDs are not in
 * declaration order. IDispatch callers bind by ID, so the advanced send must keep 8 and the queue
 * check must keep 9.
 */
using System;
using System.Runtime.InteropServices;

namespace PELTENOR.Interop.Notifications
{
    [ComVisible(true)]
    [Guid("6CE69501-640A-433C-8731-7D1B364E41DB")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IQWNotificationClient
    {
        [DispId(1)]
        [ComVisible(true)]
        [Obsolete("Notifications are now sent from a background task.")]
        string SendRulesViolationNotification(QWNotificationRulesViolation notificationInfo);

        [DispId(2)]
        [ComVisible(true)]
        [Obsolete("Use HasAnyNotificationEnabled instead.")]
        bool HasAnyNoticationEnabled();

        [DispId(3)]
        [ComVisible(true)]
        [Obsolete("Notifications are now sent from a background task.")]
        string SendAlarmAcknowledgedNotification(QWNotificationAlarmAcknowledged notificationInfo);

        [DispId(4)]
        [ComVisible(true)]
        [Obsolete("Use HasAnyAlarmAcknowledgedNotificationEnabled instead.")]
        bool HasAnyAlarmAcknowledgedNoticationEnabled();

        /// <summary>
        /// Optional parameters default to null, so a late-bound caller may omit the sender and, in
        /// the advanced send, the trailing addresses and attachments.
        /// </summary>
        [DispId(5)]
        [ComVisible(true)]
        string SendEmailNotification(string toAddress, string subject, string textBody, string htmlBody, string? fromAddress = null);

        [DispId(8)]
        [ComVisible(true)]
        string SendAdvancedEmailNotification(string toAddress, string subject, string textBody, string htmlBody,
            string? fromAddress = null, string? ccAddress = null, string? bccAddress = null, string? replyToAddress = null,
            string? attachment1 = null, string? attachment2 = null, string? attachment3 = null);

        [DispId(6)]
        [ComVisible(true)]
        bool HasAnyNotificationEnabled();

        [DispId(7)]
        [ComVisible(true)]
        bool HasAnyAlarmAcknowledgedNotificationEnabled();

        [DispId(9)]
        [ComVisible(true)]
        bool IsMessageInQueue(string messageId);
    }
}
