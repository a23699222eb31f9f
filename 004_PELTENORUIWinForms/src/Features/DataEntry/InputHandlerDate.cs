using PELTENOR.LegacyCOM.Interop.QWRep60;
using PELTENOR.Shared;
using PELTENOR.UI.WinForms.Controls;

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;

namespace PELTENOR.UI.WinForms.Features.DataEntry;

/// <summary>
/// Handles user input validation and formatting for date fields based on a specified data field variable.
/// </summary>
/// <remarks>InputHandlerDate is typically used in data entry scenarios where date values must be validated and
/// formatted according to business rules. It manages the initialization, configuration, and state of <br/>related input
/// controls, including masked text boxes and helper buttons for date selection. All dates are enforced to use the format
/// "yyyy-MM-dd". This class ensures that only valid date values are accepted and provides feedback for invalid
/// input.</remarks>
public class InputHandlerDate : IInputHandler
{
	#region constructor

	/// <summary>
	/// Initializes a new instance of the InputHandlerDate class using the specified data field variable and date input
	/// panel.
	/// </summary>
	/// <param name="variable">The data field that defines the date input. Cannot be null.</param>
	/// <param name="maskedTextInputPanel">The panel containing the masked text input controls for date entry. Must include all required date input controls. Cannot be null.</param>
	/// <exception cref="ArgumentNullException">Thrown if variable is null.</exception>
	/// <exception cref="ArgumentNullException">Thrown if maskedTextInputPanel is null or if any required controls are missing from the panel.</exception>
	public InputHandlerDate(QWDataFieldWrapper variable, Panel maskedTextInputPanel)
	{
		_variable = variable ?? throw new ArgumentNullException(nameof(variable), "Variable cannot be null.");
		_maskedTextInputPanel = maskedTextInputPanel ?? throw new ArgumentNullException(nameof(maskedTextInputPanel), "Masked text input panel cannot be null.");

		// All of these controls are looked up by name; any that is missing makes the constructor
		// throw.
		_maskedInputTextControl = _maskedTextInputPanel.FindControl("inputMaskedText") as MaskedTextBox ?? throw new ArgumentNullException(nameof(_maskedInputTextControl), "Date text control cannot be null.");
		_maskedTextInputSize = _maskedTextInputPanel.FindControl("lblMaskedTextInputSize") as Label ?? throw new ArgumentNullException(nameof(_maskedTextInputSize), "Input size control cannot be null.");
		_maskedTextFormat = _maskedTextInputPanel.FindControl("lblMaskedTextFormat") as Label ?? throw new ArgumentNullException(nameof(_maskedTextFormat), "Masked text format label cannot be null.");

		// The control names do not match their roles: BtnFormat2 is Today, BtnFormat1 is Yesterday
		// and BtnFormat3 is Calendar.
		_buttonToday = _maskedTextInputPanel.FindControl("BtnFormat2") as Button ?? throw new ArgumentNullException(nameof(_buttonToday), "BtnFormat2 cannot be null.");
		_buttonYesterday = _maskedTextInputPanel.FindControl("BtnFormat1") as Button ?? throw new ArgumentNullException(nameof(_buttonYesterday), "BtnFormat1 cannot be null.");
		_buttonCalendar = _maskedTextInputPanel.FindControl("BtnFormat3") as Button ?? throw new ArgumentNullException(nameof(_buttonCalendar), "BtnFormat3 cannot be null.");

		_invalidValue = _maskedTextInputPanel.FindControl("lblFormatInvalidValue") as Label ?? throw new ArgumentNullException(nameof(_invalidValue), "Invalid value label cannot be null.");
	}

	#endregion constructor

	#region constants

	/// <summary>
	/// Applies a format to display a 4 - digit year, 2 - digit month and day.
	/// </summary>
	private const string DATA_ENTRY_FORMAT = "yyyy-MM-dd";

	/// <summary>
	/// Mask is set to enforce input of 8 numeric digits.
	/// </summary>
	private const string DATA_ENTRY_MASK = "0000-00-00";

	#endregion constants

	#region variables

	/// <summary>
	/// Represents the data field variable associated with this instance.
	/// </summary>
	/// <remarks>The constructor rejects a null data field.</remarks>
	private readonly QWDataFieldWrapper? _variable;

	/// <summary>
	/// Represents a masked text box control used for inputting masked text.
	/// </summary>
	/// <remarks>This control receives the date input.</remarks>
	private readonly MaskedTextBox _maskedInputTextControl;

	/// <summary>
	/// Represents the label that shows the input length against the maximum length.
	/// </summary>
	/// <remarks>This label is updated whenever the masked text changes.</remarks>
	private readonly Label _maskedTextInputSize;

	/// <summary>
	/// Represents the invalid input notification.
	/// </summary>
	/// <remarks>This enhances the visibility of input errors within components.</remarks>
	private readonly Label _invalidValue;

	/// <summary>
	/// Represents the panel containing the masked input controls.
	/// </summary>
	/// <remarks>This panel is shown when the handler is configured.</remarks>
	private readonly Panel _maskedTextInputPanel;

	/// <summary>
	/// Represents the input format control.
	/// </summary>
	/// <remarks>Placeholder for the input format.</remarks>
	private readonly Label _maskedTextFormat;

	/// <summary>
	/// Represents the button that sets today's date.
	/// </summary>
	private readonly Button _buttonToday;

	/// <summary>
	/// Represents the button that sets yesterday's date.
	/// </summary>
	private readonly Button _buttonYesterday;

	/// <summary>
	/// Represents the button that shows a calendar for selecting a date.
	/// </summary>
	private readonly Button _buttonCalendar;

	/// <summary>
	/// Indicates whether the input is read-only.
	/// </summary>
	private bool _readOnly;

	/// <summary>
	/// Indicates whether the helper buttons have been configured.
	/// </summary>
	private bool _helperButtonsConfigured;

	/// <summary>
	/// Holds the initial value of the input date before conversion.
	/// </summary>
	private string _initialValue;

	#endregion variables

	#region IInputHandler

	/// <summary>
	/// Gets the Control that should receive initial focus when this form is displayed.
	/// </summary>
	/// <returns>Always null.</returns>
	public Control? InitialFocus => null;

	/// <summary>
	/// Gets a value indicating whether the input is in read - only mode and cannot be modified.
	/// </summary>
	public bool ReadOnly
	{
		get => _readOnly;
		private set
		{
			if (_readOnly == value)
				return;

			_readOnly = value;

			// Only the text box is disabled here; ConfigureHelperButtons hides the helper buttons
			// separately, so callers must call both.
			_maskedInputTextControl.Enabled = !_readOnly;
		}
	}

	/// <summary>
	/// Gets the reason why the widget is read-only, if applicable.
	/// </summary>
	public string ReadOnlyReason => string.Empty;

	/// <summary>
	/// Gets or sets the current value associated with this instance.
	/// The control has mask support so a mask handler is needed to get the pure value input from the user.
	/// Based on the format details defined by the field this method attempts to get the value ins the approiate format.
	/// </summary>
	public string? Value
	{
		get
		{
			// The raw user input is used, so a mask with no input counts as blank and is returned
			// as it is.
			var text = _maskedInputTextControl.GetMaskedTextBoxValue();
			if (string.IsNullOrWhiteSpace(text))
				return text;

			// Only yyyy-MM-dd input is accepted here; anything else falls back to the value before
			// conversion, so half-typed dates are never saved.
			if (DateTime.TryParseExact(text, DATA_ENTRY_FORMAT, CultureInfo.InvariantCulture, DateTimeStyles.None, out var dt))
				return dt.ToString(DATA_ENTRY_FORMAT);

			// With an initial value of "2024-13-01", an invalid edit returns that unchanged string
			// and not what the user typed.
			return _initialValue;
		}
		set
		{
			if (ReadOnly)
				return;

			SetValue(value);
		}
	}

	/// <summary>
	/// Sets the value of the masked input, showing a notification when it is not a valid date.
	/// </summary>
	/// <param name="value">The value to display.</param>
	private void SetValue(string? value)
	{
		// Whitespace clears the box but leaves any invalid-value notice that was shown earlier.
		if (string.IsNullOrWhiteSpace(value))
		{
			_maskedInputTextControl.Text = string.Empty;
		}
		else
		{
			if (DateTime.TryParseExact(value, DATA_ENTRY_FORMAT, CultureInfo.InvariantCulture, DateTimeStyles.None, out var dt))
			{
				_maskedInputTextControl.Text = dt.ToString(DATA_ENTRY_FORMAT);
			}
			else
			{
				_maskedInputTextControl.Text = value;

				// The placeholders are replaced in the label's own text, so after one replacement
				// a later invalid value shows the first value again.
				_invalidValue.Text = _invalidValue.Text
					.Replace("[Type]", Resources.CellEditorDateType)
					.Replace("[Value]", value);

				_invalidValue.Visible = true;
			}
		}

		// Focus moves to the box after every set, including those from the helper buttons.
		_maskedInputTextControl.Focus();
	}

	/// <summary>
	/// Returns the current value formatted to the fixed field width and enclosed in double quotation marks.
	/// </summary>
	/// <returns>The formatted value for the output file.</returns>
	public string GetFormattedValueForOutputFile()
	{
		// Variable number 1 gets different fixed-width handling through the second argument of
		// FormatAsFixedWidth.
		var field = Value!.FormatAsFixedWidth(_variable!.MaxLength, _variable.VariableNo == 1);
		return "\"" + field + "\"";
	}

	/// <summary>
	/// Converts a value in the legacy date format of the field to the data entry format.
	/// </summary>
	/// <param name="initialValue">The value in the legacy format.</param>
	/// <param name="formatInfo">The format information of the field.</param>
	/// <returns>The converted value, or the original value when it cannot be parsed.</returns>
	private string FixValueFromLegacy(string initialValue, QWDataFieldFormats formatInfo)
	{
		// Map the legacy format to a .NET date format.
		var df = formatInfo.DateFormat.ToUpperInvariant();
		// This check runs after ToUpperInvariant, so an empty format falls back to the data entry
		// format and then goes through the mapping below.
		if (string.IsNullOrEmpty(df))
			df = DATA_ENTRY_FORMAT;

		// After upper-casing, 'm' no longer appears, so minutes cannot be mapped; "YYYY-MM-DD"
		// becomes "yyyy-MM-dd", and "YYYYMMDD" with "20240131" gives "2024-01-31".
		df = df.Replace('Y', 'y').Replace('m', 'M').Replace('D', 'd');

		if (DateTime.TryParseExact(initialValue, df, CultureInfo.InvariantCulture, DateTimeStyles.None, out var dt))
			return dt.ToString(DATA_ENTRY_FORMAT);

		// A value that does not parse is passed on unchanged, and SetValue then shows it as
		// invalid.
		return initialValue;
	}

	/// <summary>
	/// Determines the input masking.
	/// </summary>
	/// <param name="initialValue">The value shown initially.</param>
	/// <returns>True if this handler handles the variable; otherwise false.</returns>
	public bool Configure(string? initialValue)
	{
		// Text fields are handled here only when they have a date format; the checkbox handler
		// also accepts Text fields, so the order in which handlers are tried matters.
		if (_variable!.Type != QWDataFieldTypes.DateTime && _variable.Type != QWDataFieldTypes.Text)
			return false; // no match, let someone else handle it

		var varFormat = _variable.GetVariableFormatInfo();
		if (varFormat is null)
			return false; // no format information

		if (string.IsNullOrEmpty(varFormat.DateFormat))
			return false; // no date format specified

		// Original Value / InitialValue before conversion
		_initialValue = initialValue!;

		// Converts the original initial value to the correct data entry.
		initialValue = FixValueFromLegacy(initialValue!, varFormat);

		// The mask has to be set before SetValue, so the assigned text is laid out in the mask.
		_maskedTextInputPanel.Visible = true;
		_maskedInputTextControl.Mask = DATA_ENTRY_MASK;

		// Assigns the masked input to the given value.
		SetValue(initialValue);

		// Input size and format hints
		_maskedTextInputSize.Text = $"{_maskedInputTextControl.GetUserInputLengthWithLiterals()} of {_variable.MaxLength}";
		// This hint is fixed because input is always entered in the data entry format, whatever
		// the legacy format is.
		_maskedTextFormat.Text = "( yyyy-MM-dd )";

		// Keeps the input size hint up to date while the user types.
		_maskedInputTextControl.TextChanged += (s, e) =>
		{
			// A new TextChanged handler is added on every Configure call, so configuring again
			// adds duplicate handlers.
			_maskedTextInputSize.Text = $"{_maskedInputTextControl.GetUserInputLengthWithLiterals()} of {_variable.MaxLength}";
		};

		// ReadOnly has to be set before ConfigureHelperButtons, which reads it to choose between
		// hiding and showing the buttons.
		ReadOnly = _variable.Protected;
		ConfigureHelperButtons();

		return true;
	}

	/// <summary>
	/// Configures the user interface buttons for date input helpers
	/// </summary>
	private void ConfigureHelperButtons()
	{
		// Read-only fields hide the helpers and disable them, so they cannot be reached by
		// keyboard either.
		if (ReadOnly)
		{
			_buttonCalendar.Visible = false;
			_buttonCalendar.Enabled = false;
			_buttonToday.Visible = false;
			_buttonToday.Enabled = false;
			_buttonYesterday.Visible = false;
			_buttonYesterday.Enabled = false;
			return;
		}

		_buttonToday.Visible = true;
		_buttonToday.Enabled = true;

		_buttonYesterday.Visible = true;
		_buttonYesterday.Enabled = true;

		_buttonCalendar.Visible = true;
		_buttonCalendar.Enabled = true;

		// The Click handlers are wired only once; later calls only change visibility, which avoids
		// adding duplicate handlers.
		if (_helperButtonsConfigured)
			return;

		_buttonToday.Text = Resources.CellEditorDateToday;
		// Today and Yesterday go through Value, so they do nothing while the field is read-only.
		_buttonToday.Click += (s, e) => { Value = DateTime.Today.ToString(DATA_ENTRY_FORMAT); };

		_buttonYesterday.Text = Resources.CellEditorDateYesterday;
		_buttonYesterday.Click += (s, e) => { Value = DateTime.Today.AddDays(-1).ToString(DATA_ENTRY_FORMAT); };

		_buttonCalendar.Text = Resources.CellEditorDateCalendar;
		// Each click builds a new calendar and drop-down; they are not reused.
		_buttonCalendar.Click += (s, e) =>
		{
			// Create the MonthCalendar
			var calendar = new MonthCalendar
			{
				MaxSelectionCount = 1
			};

			// Host it in a ToolStripDropDown
			var host = new ToolStripControlHost(calendar)
			{
				Margin = Padding.Empty,
				Padding = Padding.Empty,
				AutoSize = false,
				Size = calendar.Size,
				Font = _buttonCalendar.Font
			};

			var dropDown = new ToolStripDropDown
			{
				Padding = Padding.Empty
			};
			dropDown.Items.Add(host);

			// Date selected logic.
			calendar.DateSelected += (s2, args) =>
			{
				// The calendar calls SetValue directly and skips the read-only check; this works
				// because the button is hidden when the field is read-only.
				SetValue(args.Start.ToString(DATA_ENTRY_FORMAT));
				dropDown.Close();
			};

			// Show the dropdown below the calendar button
			dropDown.Show(_buttonCalendar, 0, _buttonCalendar.Height);
		};

		_helperButtonsConfigured = true;
	}

	/// <summary>
	/// Gets the validation error for the current input.
	/// </summary>
	/// <returns>An error text when the input is not a valid date; otherwise an empty string.</returns>
	public string GetValidationError()
	{
		var errorText = string.Empty;

		// An empty mask is not an error, so a date field can be left blank.
		if (!_maskedInputTextControl.HasUserInput())
			return errorText;

		// The masked Text includes the literals, such as "2024-01-31", which is why it is parsed
		// with the dash format.
		if (!DateTime.TryParseExact(_maskedInputTextControl.Text, DATA_ENTRY_FORMAT, CultureInfo.InvariantCulture, DateTimeStyles.None, out _))
			errorText = ResourceFormats.InvalidDateFormat(DATA_ENTRY_FORMAT);

		return errorText;
	}

	/// <summary>
	/// Unprotects the current data field, clearing its protected state if set.
	/// </summary>
	/// <remarks>If the data field is not protected, this method has no effect.</remarks>
	public void Unprotect()
	{
		if (!_variable!.Protected)
			return;

		// Unprotect also shows the helper buttons and moves focus to the box, ready for editing.
		ReadOnly = false;
		ConfigureHelperButtons();
		_maskedInputTextControl.Focus();
	}

	/// <summary>
	/// Resets the protected state of the data field based on its configuration.
	/// </summary>
	/// <remarks>If the data field is already unprotected, the method has no effect. When the data field is
	/// protected, calling this method disables editing to restore read-only state.</remarks>
	public void ResetProtected()
	{
		if (!_variable!.Protected)
			return;

		// This hides the helper buttons again after an earlier Unprotect.
		ReadOnly = true;
		ConfigureHelperButtons();
	}

	/// <summary>
	/// Gets a dictionary containing the updated values for the current variable.
	/// </summary>
	/// <remarks>The returned dictionary contains a single entry mapping this variable's application variable
	/// number to its current value. This allows callers to retrieve the updated value for this variable in a consistent
	/// format.</remarks>
	/// <param name="repository">The repository instance to use when retrieving updated values.</param>
	/// <returns>A read-only dictionary containing the application variable number as the key and the new value as the value for
	/// the current variable.</returns>
	public IReadOnlyDictionary<int, string> GetUpdatedValues(QWRepositoryWrapper repository)
	{
		return new Dictionary<int, string>
		{
			{ _variable!.ApplicationVariableNo, Value! }
		};
	}

	#endregion IInputHandler
}
