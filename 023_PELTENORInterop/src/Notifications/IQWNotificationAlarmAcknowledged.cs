/*
 * Declares the COM-visible property bag for an acknowledged-alarm notification and marks it
 * Obsolete. The obsolete SendAlarmAcknowledgedNotification takes a QWNotificationAlarmAcknowledged
 * argument. Every member is a string, including VariableNo and VariablePosition, so numbers and
 * dates arrive already formatted. No DispIds or interface type are set, so it defaults to a dual
 * interface.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;

namespace PELTENOR.Interop.Notifications;

[ComVisible(true)]
[Guid("EC9C8190-1D34-43F0-8337-59125903672E")]
[Obsolete("Notifications are now sent from a background task.")]
public interface IQWNotificationAlarmAcknowledged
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
    /// Unlike the int VariableNo on IQWAlarm, this one is a string, so callers format the number
    /// themselves.
    /// </summary>
    [ComVisible(true)]
    string VariableNo { get; set; }
    [ComVisible(true)]
    string VariablePosition { get; set; }
    [ComVisible(true)]
    string Value { get; set; }
    [ComVisible(true)]
    string RecordDate { get; set; }
    [ComVisible(true)]
    string RecordTime { get; set; }
    [ComVisible(true)]
    string UserName { get; set; }
    [ComVisible(true)]
    string ViewName { get; set; }
    /// <summary>
    /// The seven limit fields, from USL to LCL, are strings too, so this interface rejects no empty
    /// or non-numeric value.
    /// </summary>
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
    [ComVisible(true)]
    string LCL { get; set; }
}
