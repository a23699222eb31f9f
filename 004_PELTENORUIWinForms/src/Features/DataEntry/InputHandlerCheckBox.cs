using PELTENOR.LegacyCOM.Interop.QWRep60;
using PELTENOR.UI.WinForms.Controls;

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace PELTENOR.UI.WinForms.Features.DataEntry;

/// <summary>
/// Provides input handling for checkbox variables, including validation and UI configuration for data entry scenarios.
/// </summary>
/// <remarks>InputHandlerCheckBox manages the lifecycle and state of checkbox controls associated with data entry
/// variables, supporting both text and numeric types. It supports dynamic configuration based on variable
/// settings, enables or disables controls based on protection state, and ensures that user input is handled consistently
/// with variable requirements. This class is suitable for forms where checkboxes represent True/False or multi-state
/// selections, and integrates with broader input validation and update workflows.</remarks>
public class InputHandlerCheckBox : IInputHandler
{
	#region constructor

	/// <summary>
	/// Initializes a new instance of the InputHandlerCheckBox class with the specified variable and checkbox input panel.
	/// </summary>
	/// <param name="variable">The data field that defines the checkbox input. Cannot be null.</param>
	/// <param name="checkBoxInputPanel">The panel containing the checkbox input controls. Cannot be null and must include the required checkbox
	/// controls.</param>
	/// <exception cref="ArgumentNullException">Thrown if variable is null, checkBoxInputPanel is null, or if the checkbox input panel does not contain the required
	/// checkbox controls ('RadioTrue' and 'RadioFalse').</exception>
	public InputHandlerCheckBox(QWDataFieldWrapper variable, Panel checkBoxInputPanel)
	{
		_variable = variable ?? throw new ArgumentNullException(nameof(variable), "Variable cannot be null.");
		_checkBoxInputPanel = checkBoxInputPanel ?? throw new ArgumentNullException(nameof(checkBoxInputPanel), "CheckBox input panel cannot be null.");

		// Both radio buttons are looked up by name; if either is missing, the constructor throws.
		_buttonCheckBoxTrue = _checkBoxInputPanel.FindControl("RadioTrue") as RadioButton ?? throw new ArgumentNullException(nameof(_buttonCheckBoxTrue), "Button for true value cannot be null.");
		_buttonCheckBoxFalse = _checkBoxInputPanel.FindControl("RadioFalse") as RadioButton ?? throw new ArgumentNullException(nameof(_buttonCheckBoxFalse), "Button for false value cannot be null.");
	}

	#endregion constructor

	#region variables

	/// <summary>
	/// Represents a data field variable associated with this instance.
	/// </summary>
	/// <remarks>The constructor rejects a null data field. This field is intended for
	/// internal use and is not exposed publicly.</remarks>
	private readonly QWDataFieldWrapper? _variable;

	/// <summary>
	/// Represents the panel containing checkbox input controls for handling boolean values.
	/// </summary>
	/// <remarks>This panel is used to house radio buttons or checkboxes to facilitate user input.</remarks>
	private readonly Panel _checkBoxInputPanel;

	/// <summary>
	/// Represents the radio button that indicates a true value.
	/// </summary>
	private readonly RadioButton _buttonCheckBoxTrue;

	/// <summary>
	/// Represents the radio button for the false checkbox value.
	/// </summary>
	private readonly RadioButton _buttonCheckBoxFalse;

	/// <summary>
	/// Represents the string value for checkbox false conditions.
	/// </summary>
	private string _checkBoxFalseValue = "0";

	/// <summary>
	/// Represents the true value for checkbox.
	/// </summary>
	private string _checkBoxTrueValue = "1";

	/// <summary>
	/// Holds the current value of the instance.
	/// </summary>
	/// <remarks>This variable can be set or retrieved throughout the class to manage its state.</remarks>
	private string _value = string.Empty;

	/// <summary>
	/// Indicates whether the input is read-only.
	/// </summary>
	private bool _readOnly;

	/// <summary>
	/// Indicates whether the radio button event handlers are attached.
	/// </summary>
	private bool _handlersAttached;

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
		// ReadOnly drives both the Enabled state of the buttons and whether the handlers are
		// attached, so the two never get out of step.
		get => _readOnly;
		private set
		{
			// Setting the same value again returns early, so the handlers are never attached or
			// detached twice.
			if (_readOnly == value)
				return;

			_readOnly = value;

			_buttonCheckBoxFalse.Enabled = !_readOnly;
			_buttonCheckBoxTrue.Enabled = !_readOnly;

			if (_readOnly)
				DetachHandlers();
			else
				AttachHandlers();
		}
	}

	/// <summary>
	/// Gets the reason why the widget is read-only, if applicable.
	/// </summary>
	public string ReadOnlyReason => string.Empty;

	/// <summary>
	/// Gets or sets the current value associated with this instance.
	/// </summary>
	/// <remarks>Assigning a new value updates the underlying state if the instance is not in read - only mode.
	/// Values other than the true value are stored as the false value.</remarks>
	public string Value
	{
		get => _value;
		set
		{
			if (ReadOnly)
				return;

			SetValue(value);
		}
	}

	/// <summary>
	/// Set the value for the checkbox input.
	/// </summary>
	/// <param name="value">The value to select.</param>
	private void SetValue(string value)
	{
		// Any value other than the true value, ignoring case, and also null or empty, is stored as
		// the false value; with values "J"/"N", input "j" stores "J" and "x" stores "N".
		_value = string.IsNullOrEmpty(value)
			? _checkBoxFalseValue
			: value.Equals(_checkBoxTrueValue, StringComparison.OrdinalIgnoreCase)
				? _checkBoxTrueValue
				: _checkBoxFalseValue;

		_buttonCheckBoxTrue.Checked = _value.Equals(_checkBoxTrueValue, StringComparison.OrdinalIgnoreCase);
		// The false button always mirrors the true one, so exactly one of them is checked.
		_buttonCheckBoxFalse.Checked = !_buttonCheckBoxTrue.Checked;
	}

	/// <summary>
	/// Returns a formatted string representation of the checkbox value, suitable for saving to the output file.
	/// </summary>
	/// <remarks>The returned string encloses the checkbox value in double quotation marks to indicate that it is
	/// a string literal. This format is typically required for CSV or similar output files where string values need to
	/// be explicitly quoted.</remarks>
	/// <returns>
	/// A string containing the checkbox value enclosed in double quotation marks.
	/// </returns>
	public string GetFormattedValueForOutputFile()
	{
		// The value is always quoted, also for Enum fields with numeric true and false values.
		return "\"" + Value + "\"";
	}

	/// <summary>
	/// Configures the input handler for checkbox input.
	/// </summary>
	/// <param name="initialValue">The value selected initially.</param>
	/// <returns>True if this handler handles the variable; otherwise false.</returns>
	public bool Configure(string initialValue)
	{
		// Only Text and Enum fields that have a checkbox format are taken; any other field is left
		// for the other handlers.
		if (_variable!.Type != QWDataFieldTypes.Text && _variable.Type != QWDataFieldTypes.Numeric)
			return false; // no match, let someone else handle it

		var varFormat = _variable.GetVariableFormatInfo();
		if (varFormat is null)
			return false; // no format information

		if (string.IsNullOrEmpty(varFormat.CheckBoxFormat))
			return false; // no check box format specified

		// The configured values replace the "0"/"1" defaults and must be read before SetValue,
		// which compares against them.
		_checkBoxFalseValue = varFormat.CheckBoxFalseValue!;
		_checkBoxTrueValue = varFormat.CheckBoxTrueValue!;

		if (_variable.Type == QWDataFieldTypes.Numeric)
		{
			// An Enum field needs both values to be numeric; if not, the variable is passed on to
			// other handlers.
			if (!decimal.TryParse(_checkBoxFalseValue, out _) || !decimal.TryParse(_checkBoxTrueValue, out _))
				return false;
		}

		_checkBoxInputPanel.Visible = true;
		SetValue(initialValue);

		// The leading "&" turns the first character of each value into the keyboard shortcut of
		// its button.
		_buttonCheckBoxFalse.Text = "&" + _checkBoxFalseValue;
		_buttonCheckBoxTrue.Text = "&" + _checkBoxTrueValue;

		// If the field is protected, the setter detaches handlers that were never attached;
		// AttachHandlers then attaches them anyway, so the buttons are disabled but still wired.
		ReadOnly = _variable.Protected;
		AttachHandlers();
		return true;
	}

	/// <summary>
	/// Attaches the event handlers of the radio buttons.
	/// </summary>
	private void AttachHandlers()
	{
		// The flag keeps each handler attached only once, even though both ReadOnly and Configure
		// call this method.
		if (_handlersAttached)
			return;

		_buttonCheckBoxTrue.PreviewKeyDown += RadioButton_PreviewKeyDown;
		_buttonCheckBoxFalse.PreviewKeyDown += RadioButton_PreviewKeyDown;

		_buttonCheckBoxFalse.MouseClick += RadioButton_MouseClick;
		_buttonCheckBoxTrue.MouseClick += RadioButton_MouseClick;

		_buttonCheckBoxFalse.KeyDown += RadioButton_KeyDown;
		_buttonCheckBoxTrue.KeyDown += RadioButton_KeyDown;

		// CheckedChanged is attached here but not detached in DetachHandlers, so the value keeps
		// following the buttons while the field is read-only.
		_buttonCheckBoxFalse.CheckedChanged += RadioButton_CheckedChanged;
		_buttonCheckBoxTrue.CheckedChanged += RadioButton_CheckedChanged;

		_handlersAttached = true;
	}

	/// <summary>
	/// Sets the checbox accordingly
	/// </summary>
	/// <param name="sender">The radio button that raised the event.</param>
	/// <param name="e">The event data.</param>
	private void RadioButton_CheckedChanged(object? sender, EventArgs e)
	{
		// Reading the true button's state covers changes from either button, since they always
		// move together.
		SetValue(_buttonCheckBoxTrue.Checked ? _checkBoxTrueValue : _checkBoxFalseValue);
	}

	/// <summary>
	/// Detaches the key and mouse event handlers of the radio buttons.
	/// </summary>
	private void DetachHandlers()
	{
		// Returning early when nothing is attached keeps the unsubscribe calls balanced with the
		// subscribe calls.
		if (!_handlersAttached)
			return;

		_buttonCheckBoxTrue.PreviewKeyDown -= RadioButton_PreviewKeyDown;
		_buttonCheckBoxFalse.PreviewKeyDown -= RadioButton_PreviewKeyDown;

		_buttonCheckBoxFalse.MouseClick -= RadioButton_MouseClick;
		_buttonCheckBoxTrue.MouseClick -= RadioButton_MouseClick;

		_buttonCheckBoxFalse.KeyDown -= RadioButton_KeyDown;
		_buttonCheckBoxTrue.KeyDown -= RadioButton_KeyDown;

		_handlersAttached = false;
	}

	/// <summary>
	/// Mouse click event for radio buttons.
	/// </summary>
	/// <param name="sender">The radio button that raised the event.</param>
	/// <param name="e">The event data.</param>
	private void RadioButton_MouseClick(object? sender, MouseEventArgs e)
	{
		AcceptSelection((RadioButton)sender!);
	}

	/// <summary>
	/// Preview key down event for radio buttons.
	/// This allows the Enter key to be treated as an input key.
	/// </summary>
	/// <param name="sender">The radio button that raised the event.</param>
	/// <param name="e">The event data.</param>
	private void RadioButton_PreviewKeyDown(object? sender, PreviewKeyDownEventArgs e)
	{
		// Without this, Enter would be handled as a dialog key and never reach KeyDown on the
		// radio button.
		if (e.KeyCode == Keys.Return)
			e.IsInputKey = true;
	}

	/// <summary>
	/// Key down event for radio buttons.
	/// This handles the Enter key to accept the selection.
	/// </summary>
	/// <param name="sender">The radio button that raised the event.</param>
	/// <param name="e">The event data.</param>
	private void RadioButton_KeyDown(object? sender, KeyEventArgs e)
	{
		switch (e.KeyCode)
		{
			// SuppressKeyPress stops the Enter key from also reaching the form's own accept
			// handling, so the selection is accepted only once.
			case Keys.Return:
				AcceptSelection((RadioButton)sender!);
				e.Handled = true;
				e.SuppressKeyPress = true;
				break;
		}
	}

	/// <summary>
	/// AcceptSelection
	/// </summary>
	/// <param name="radioButton">The radio button that was selected.</param>
	private void AcceptSelection(RadioButton radioButton)
	{
		// Assigning Value is ignored while the field is read-only, but the accept button is
		// pressed either way.
		if (ReferenceEquals(radioButton, _buttonCheckBoxTrue))
		{
			Value = _checkBoxTrueValue;
		}
		else if (ReferenceEquals(radioButton, _buttonCheckBoxFalse))
		{
			Value = _checkBoxFalseValue;
		}

		// Choosing an option confirms the entry straight away, so one click or Enter both selects
		// a value and accepts the form.
		_checkBoxInputPanel.CallAcceptButton();
	}

	/// <summary>
	/// Gets the validation error for the current input.
	/// </summary>
	/// <returns>Always an empty string.</returns>
	public string GetValidationError()
	{
		// CheckBox controls have no validation to expose.
		return string.Empty;
	}

	/// <summary>
	/// Unprotects the current data field, clearing its protected state if set.
	/// </summary>
	/// <remarks>If the data field is not protected, this method has no effect.</remarks>
	public void Unprotect()
	{
		// Only a protected field can be unlocked; an editable field stays as it is.
		if (!_variable!.Protected)
			return;

		ReadOnly = false;
	}

	/// <summary>
	/// Resets the protected state of the data field based on its configuration.
	/// </summary>
	/// <remarks>If the data field is already unprotected, the method has no effect. When the data field is
	/// protected, calling this method disables editing to restore read-only state.</remarks>
	public void ResetProtected()
	{
		// An unprotected field is never made read-only here, even after other changes.
		if (!_variable!.Protected)
			return;

		ReadOnly = true;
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
		// The value is the stored true or false value, unquoted, unlike the output file format.
		return new Dictionary<int, string>
		{
			{ _variable!.ApplicationVariableNo, Value! }
		};
	}

	#endregion IInputHandler
}
