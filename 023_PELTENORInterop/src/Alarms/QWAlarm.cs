using System.Runtime.InteropServices;

namespace PELTENOR.Interop.Alarms;

/// <summary>
/// This is a data carrier returned to COM clients. Every string property defaults to an empty
/// string so the legacy side never receives null.
/// </summary>
[ComVisible(true)]
[Guid("5E28F69E-690C-4D73-9F7D-45C7B7D57890")]
[ClassInterface(ClassInterfaceType.None)]
public class QWAlarm : IQWAlarm
{
	public string AlarmTriggerId { get; set; } = string.Empty;
	public int VariableNo { get; set; }
	public string RuleName { get; set; } = string.Empty;

	/// <summary>
	/// Timestamp when the alarm was created, in local time.
	/// </summary>
	public string CreatedAt { get; set; } = string.Empty;

	public string CreatedBy { get; set; } = string.Empty;
	/// <summary>
	/// This is empty when the alarm is not linked to a logsheet record.
	/// </summary>
	public string LogsheetRecordKey { get; set; } = string.Empty;
	public bool RequireAcknowledgement { get; set; }
	public string AcknowledgedBy { get; set; } = string.Empty;

	/// <summary>
	/// Timestamp when the alarm was acknowledged, in local time.
	/// </summary>
	public string AcknowledgedAt { get; set; } = string.Empty;

	/// <summary>
	/// This is empty when the alarm has no last value.
	/// </summary>
	public string LastValue { get; set; } = string.Empty;
}
