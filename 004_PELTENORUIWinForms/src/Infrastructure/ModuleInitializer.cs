using Syncfusion.Licensing;
using Syncfusion.WinForms.Controls;

using System.Drawing;
using System.Windows.Forms;

namespace PELTENOR.UI.WinForms.Infrastructure;

/// <summary>
/// Handles the initialization of WinForms - specific modules by registering required components and libraries.
/// This includes configuring licenses for third - party libraries and other necessary setup for WinForms applications.
/// </summary>
public static class ModuleInitializer
{
	#region constructor

	/// <summary>
	/// The static constructor runs once, before the first use of this class, so the license is
	/// registered before any Syncfusion form is created; calling Initialize is enough to trigger
	/// it.
	/// </summary>
	static ModuleInitializer()
	{
		SyncfusionLicenseProvider.RegisterLicense("YOUR-SYNCFUSION-LICENSE-KEY");
	}

	#endregion constructor

	#region methods

	/// <summary>
	/// Forces the initialiser to run
	/// </summary>
	public static void Initialize() { }

	/// <summary>
	/// Sets the runtime style to the specified SfForm instance
	/// </summary>
	/// <param name="form">The form to style.</param>
	public static void SetFormRuntimeStyle(this SfForm form)
	{
		// The title bar and the active border share one colour, and the inactive border is a
		// lighter tone of it, so a focused form stands out from the others.
		form.Style.TitleBar.BackColor = Color.FromArgb(84, 196, 196);
		form.Style.Border.Color = Color.FromArgb(84, 196, 196);
		form.Style.Border.Width = 3;
		form.Style.InactiveBorder.Width = 3;
		form.Style.InactiveBorder.Color = Color.FromArgb(179, 229, 229);
		// CenterParent only applies when the form is shown with ShowDialog and an owner; otherwise
		// Windows places it.
		form.StartPosition = FormStartPosition.CenterParent;
		form.AllowRoundedCorners = true;
	}

	#endregion methods
}
