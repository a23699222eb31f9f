/*
 * Declares a dual COM interface for notification checks and email sending. The members at DispIds
 * 1 to 4 are obsolete. Members 2 and 4 have misspelled names whose correctly spelled twins sit at
 * 6 and 7, and they return the same kind of flag. Members 1 and 3 take notification objects for
 * sending, while mail goes out through SendEmailNotification and SendAdvancedEmailNotification.
 */
using PELTENOR.Interop.Alarms;
using System;
using System.Linq;
using System.Runtime.InteropServices;

namespace PELTENOR.Interop.Notifications;

[ComVisible(true)]
[Guid("D68EDB3A-5B13-4DFB-9AF3-1C13B9DF2921")]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface IQWNotificationClient
{
    [ComVisible(true)]
    [DispId(1)]
    [Obsolete("Notifications are now sent from a background task.")]
    string SendRulesViolationNotification([In]QWNotificationRulesViolation notificationInfo);

    /// <summary>
    /// Superseded by HasAnyNotificationEnabled at DispId 6. Callers bound to DispId 2 keep working
    /// only while this member stays.
    /// </summary>
    [ComVisible(true)]
    [DispId(2)]
    [Obsolete("Kept for backward compatibility. Use version without typo.")]
    bool HasAnyNoticationEnabled();

    [ComVisible(true)]
    [DispId(3)]
    [Obsolete("Notifications are now sent from a background task.")]
    string SendAlarmAcknowledgedNotification([In] QWNotificationAlarmAcknowledged notificationInfo);

    [ComVisible(true)]
    [DispId(4)]
    [Obsolete("Kept for backward compatibility. Use version without typo.")]
    bool HasAnyAlarmAcknowledgedNoticationEnabled();

    /// <summary>
    /// fromAddress is optional and is null when omitted. The strings carry no MarshalAs, so they
    /// use the default BSTR marshalling for COM.
    /// </summary>
    [ComVisible(true)]
    [DispId(5)]
    string SendEmailNotification(string toAddress, string subject, string textBody, string htmlBody, string? fromAddress = null);

    [ComVisible(true)]
    [DispId(6)]
    bool HasAnyNotificationEnabled();

    [ComVisible(true)]
    [DispId(7)]
    bool HasAnyAlarmAcknowledgedNotificationEnabled();

    /// <summary>
    /// Extends SendEmailNotification with cc, bcc and reply-to addresses and up to three attachment
    /// strings, all optional and null by default.
    /// </summary>
    [ComVisible(true)]
    [DispId(8)]
    string SendAdvancedEmailNotification(
        string toAddress,
        string subject,
        string textBody,
        string htmlBody,
        string? fromAddress = null,
        string? ccAddress = null,
        string? bccAddress = null,
        string? replyToAddress = null,
        string? attachment1 = null,
        string? attachment2 = null,
        string? attachment3 = null);

    /// <summary>
    /// Carries the same name and argument as IQWAlarmClient.IsMessageInQueue, but it sits on a
    /// separate interface with its own DispId.
    /// </summary>
    [ComVisible(true)]
    [DispId(9)]
    bool IsMessageInQueue(string messageId);
}
