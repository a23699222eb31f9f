/*
 * Declares the late-bound COM shape of a rules-violation notification record. It has the same
 * nineteen string properties and dispatch IDs as the alarm-acknowledged record but its own
 * interface GUID.
 */
using System.Runtime.InteropServices;

namespace PELTENOR.Interop.Notifications
{
    [ComVisible(true)]
    [Guid("FC0CD94F-A683-4798-ABF0-9A406C93DF8E")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IQWNotificationRulesViolation
    {
        string RuleIdentifier { [DispId(1)] get; set; }
        string RuleDescription { [DispId(2)] get; set; }
        string ApplicationFilePath { [DispId(3)] get; set; }
        string ApplicationTitle { [DispId(4)] get; set; }
        string ViewName { [DispId(5)] get; set; }
        string VariableName { [DispId(6)] get; set; }
        string VariableNo { [DispId(7)] get; set; }
        string VariablePosition { [DispId(8)] get; set; }
        /// <summary>
        /// Value, date and time are all plain strings, and this interface does no parsing or
        /// validation of them.
        /// </summary>
        string Value { [DispId(9)] get; set; }
        string RecordDate { [DispId(10)] get; set; }
        string RecordTime { [DispId(11)] get; set; }
        string UserName { [DispId(12)] get; set; }
        string USL { [DispId(13)] get; set; }
        string UCL { [DispId(14)] get; set; }
        string UWL { [DispId(15)] get; set; }
        string TGT { [DispId(16)] get; set; }
        string LWL { [DispId(17)] get; set; }
        string LSL { [DispId(18)] get; set; }
        string LCL { [DispId(19)] get; set; }
    }
}
