/*
 * Declares the COM-visible property bag for a rules-violation notification and marks it Obsolete.
 * It has the same 19 string members in the same order as IQWNotificationAlarmAcknowledged and
 * differs only in its name and GUID. The obsolete SendRulesViolationNotification takes a
 * QWNotificationRulesViolation argument.
 */
using System;
using System.Runtime.InteropServices;

namespace PELTENOR.Interop.Notifications;

[ComVisible(true)]
[Guid("49C9AB0D-075D-4060-9E6C-5C2CAF90570C")]
[Obsolete("Notifications are now sent from a background task.")]
public interface IQWNotificationRulesViolation
{
    [ComVisible(true)]
    string RuleIdentifier { get; set; }

    [ComVisible(true)]
    string RuleDescription { get; set; }

    [ComVisible(true)]
    string ApplicationFilePath { get; set; }

    [ComVisible(true)]
    string ApplicationTitle { get; set; }

    [ComVisible(true)]
    string VariableName { get; set; }

    /// <summary>
    /// As on the acknowledged-alarm interface, VariableNo is a string here, not the int used on
    /// IQWAlarm.
    /// </summary>
    [ComVisible(true)]
    string VariableNo { get; set; }

    [ComVisible(true)]
    string VariablePosition { get; set; }

    [ComVisible(true)]
    string Value { get; set; }

    /// <summary>
    /// The record date and time are separate strings, so a caller splits and formats a timestamp
    /// before setting them.
    /// </summary>
    [ComVisible(true)]
    string RecordDate { get; set; }

    [ComVisible(true)]
    string RecordTime { get; set; }

    [ComVisible(true)]
    string UserName { get; set; }

    [ComVisible(true)]
    string ViewName { get; set; }

    [ComVisible(true)]
    string USL { get; set; }

    [ComVisible(true)]
    string UCL { get; set; }

    [ComVisible(true)]
    string UWL { get; set; }

    [ComVisible(true)]
    string TGT { get; set; }

    [ComVisible(true)]
    string LWL { get; set; }

    [ComVisible(true)]
    string LSL { get; set; }

    /// <summary>
    /// LCL is the last member, so adding one after it leaves the slots of all existing members
    /// unchanged.
    /// </summary>
    [ComVisible(true)]
    string LCL { get; set; }
}
