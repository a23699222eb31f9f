using PELTENOR.LegacyCOM.Interop.QWRep60;

using System;
using System.Diagnostics;
using System.IO;

namespace PELTENOR.UI.WinForms.Features.DataEntry;

/// <summary>
/// Provides extension methods for data entry scenarios, specifically for launching files and retrieving variable format information from data fields.
/// </summary>
/// <remarks>DataEntryExtensions class offers utility methods   such as launching files with error handling and retrieving formatting details for data fields. All methods are static  and are intended to be used within the context of data entry applications</remarks>
public static class DataEntryExtensions
{
	#region file launcher

	/// <summary>
	/// Launches the specified file using the default application associated with its file type.
	/// </summary>
	/// <remarks>This method opens the file with the shell's default handler, such as Notepad for .txt files or
	/// the registered application for other file types. Any errors encountered during the operation are suppressed and
	/// not surfaced to the caller.</remarks>
	/// <param name="filePath">The full path to the file to launch. Cannot be null or empty. If the file does not exist, no action is taken.</param>
	public static void LaunchFile(this string filePath)
	{
		// A null, empty or whitespace path returns quietly, so callers need no check of their own.
		if (string.IsNullOrWhiteSpace(filePath))
			return;

		// A missing file is ignored instead of letting Process.Start throw.
		if (!File.Exists(filePath))
			return;

		try
		{
			// UseShellExecute must be true to open a document by its file association; when false,
			// FileName has to be an executable.
			ProcessStartInfo startInfo = new()
			{
				FileName = filePath,
				UseShellExecute = true // Let the shell open with default handler (e.g., Notepad for .txt)
			};

			// A failure to start is swallowed, so the caller never learns whether the file opened.
			Process.Start(startInfo);
		}
		catch (Exception)
		{
			// Errors are suppressed.
		}
	}

	#endregion file launcher

	#region interoperability

	/// <summary>
	/// Retrieves the legacy formatting information for the specified QWDataFieldWrapper instance.
	/// </summary>
	/// <remarks>Use this method to obtain the default or defined formatting attributes for legacy interop scenarios.
	/// The returned object can be used to format data consistently with previous COM components.</remarks>
	/// <param name="field">The data field wrapper whose variable formats are to be retrieved. When null, default formats are returned.</param>
	/// <returns>A QWDataFieldFormats instance containing the legacy formatting information for the specified data field.</returns>
	public static QWDataFieldFormats GetVariableFormatInfo(this QWDataFieldWrapper? field)
	{
		// A null field yields a default QWDataFieldFormats instead of throwing, so callers always
		// get an object back.
		return field is null
			? new QWDataFieldFormats()
			: new QWFieldFormatMapper(field).Map();
	}

	#endregion interoperability
}
