/*
 * Edits a time value for a datetime or string field through a masked text box. Configure takes the
 * field's time format, rewrites its letters as .NET custom format letters, and derives the input
 * mask from it. It keeps the format in _format, which GetValidationError later uses to parse the
 * typed text, so Configure must run first. A counter label tracks the input length against the
 * field's maximum.
 */
using PELTENOR.LegacyCOM.Interop.QWRep60;
using System;
using System.Globalization;
using System.Windows.Forms;

namespace PELTENOR.Tools.DataEntry
{
    public class InputHanlderTime : IInputHandler
    {
		private readonly QWDataFieldWrapper _variable;

		private readonly MaskedTextBox _maskedInputTextControl;
		private readonly Label _maskedTextInputSize;
		private readonly Panel _maskedTextInputPanel;
		private readonly Label _maskedTextFormat;

		/// <summary>
		/// Set by Configure and null until then.
		/// </summary>
		private string _format;

		public bool ReadOnly
		{
			get; private set;
		}

		public string Value
		{
			get
			{
				return _maskedInputTextControl.Text;
			}
		}

		public InputHanlderTime(QWDataFieldWrapper variable, Panel maskedTextInputPanel)
		{
			_variable = variable ?? throw new ArgumentNullException(nameof(variable), "Variable cannot be null.");
			_maskedTextInputPanel = maskedTextInputPanel ?? throw new ArgumentNullException(nameof(maskedTextInputPanel), "Masked text input panel cannot be null.");
			_maskedInputTextControl = _maskedTextInputPanel.FindControl("inputMaskedText") as MaskedTextBox ?? throw new ArgumentNullException(nameof(_maskedInputTextControl), "Time text control cannot be null.");
			_maskedTextInputSize = _maskedTextInputPanel.FindControl("lblMaskedTextInputSize") as Label ?? throw new ArgumentNullException(nameof(_maskedTextInputSize), "Input size control cannot be null.");
			_maskedTextFormat = _maskedTextInputPanel.FindControl("lblMaskedTextFormat") as Label ?? throw new ArgumentNullException(nameof(_maskedTextFormat), "Masked text format label cannot be null.");
		}

		public bool Configure(string initialValue)
		{
			// Returns false, showing nothing, when the field is neither datetime nor string, or
			// has no time format.
			if (_variable.Type != QWDataFieldTypes.datetime_ && _variable.Type != QWDataFieldTypes.string_)
				return false;

			var format = DataEntryExtensions.GetVariableFormatInfo(_variable);

			if (format is null || string.IsNullOrEmpty(format.TimeFormat))
				return false;

			ReadOnly = _variable.Protected;

			var dateFormat = format.TimeFormat;

			if (string.IsNullOrEmpty(dateFormat))
				dateFormat = "HH:MM:SS";
			// Upper-case M, F, T, Z and S become lower case, so 'HH:MM:SS' becomes 'HH:mm:ss',
			// reading MM as minutes and SS as seconds; H is kept, so hours stay 24-hour.
			dateFormat = dateFormat.Replace('M', 'm').Replace('F', 'f').Replace('T', 't').Replace('Z', 'z').Replace('S', 's');
			// Every format letter becomes a required digit in the mask, so "HH:mm:ss" gives the
			// mask "00\:00\:00"; other characters remain literals.
			var mask = dateFormat.Replace('h', '0').Replace('H', '0').Replace('m', '0').Replace('s', '0').Replace('f', '0').Replace('t', '0').Replace('z', '0').Replace(":", "\\:");

			_format = dateFormat;

			_maskedInputTextControl.Mask = mask;

			// Parse the initial value and set the text
			if (!string.IsNullOrEmpty(initialValue) && DateTime.TryParseExact(initialValue, dateFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime parsedDate))
			{
				_maskedInputTextControl.Text = parsedDate.ToString(dateFormat, CultureInfo.InvariantCulture);
			}

			_maskedTextInputSize.Text = $"{_maskedInputTextControl.GetUserInputLengthWithLiterals()} of {_variable.MaxLength}";

			// Show the masked text input panel.
			_maskedTextInputPanel.Visible = true;
			_maskedTextFormat.Text = $"( {dateFormat} )";
			_maskedInputTextControl.Enabled = !ReadOnly;

			// Attached after the initial text is set, so the counter follows later edits.
			_maskedInputTextControl.TextChanged += (s, e) =>
			{
				_maskedTextInputSize.Text = $"{_maskedInputTextControl.GetUserInputLengthWithLiterals()} of {_variable.MaxLength}";
			};

			return true;
		}

		public string GetValidationError()
		{
			string error = string.Empty;

			// When the box reports no user input, the empty string is returned, so a blank field
			// passes.
			if (_maskedInputTextControl.HasUserInput() == false)
				return error;

			// Parsed with the same format and culture as the initial value; '25:00:00' under
			// 'HH:mm:ss' fails and produces the message.
			if (DateTime.TryParseExact(_maskedInputTextControl.Text, _format, CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime _) == false)
				error = $"Invalid time format. Please use '{_format}'.";

			return error;
		}
	}
}
