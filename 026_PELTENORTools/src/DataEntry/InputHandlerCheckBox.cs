using System;
using System.Windows.Forms;
using PELTENOR.LegacyCOM.Interop.QWRep60;

namespace PELTENOR.Tools.DataEntry;

/// <summary>
/// Handles check box input for character and numeric type variables.
/// </summary>
public class InputHandlerCheckBox : IInputHandler
{
    private readonly QWDataFieldWrapper _variable; // Wrapper for the variable being handled
    private readonly Panel _checkBoxInputPanel; // Panel for checkbox input
    private readonly Button _buttonCheckBoxTrue; // Button for true value
    private readonly Button _buttonCheckBoxFalse; // Button for false value
    private string _checkBoxFalseValue = "0"; // Value representing false
    private string _checkBoxTrueValue = "1"; // Value representing true

    /// <summary>
    /// Indicates if the input is read-only.
    /// </summary>
    public bool ReadOnly { get; private set; }

    /// <summary>
    /// Gets the current input value.
    /// </summary>
    public string Value { get; private set; }

    /// <summary>
    /// Initializes a new instance of the <see cref="InputHandlerCheckBox"/> class.
    /// </summary>
    /// <param name="variable">The variable to handle input for.</param>
    /// <param name="checkBoxInputPanel">The panel for checkbox input.</param>
    public InputHandlerCheckBox(QWDataFieldWrapper variable, Panel checkBoxInputPanel)
    {
        _variable = variable ?? throw new ArgumentNullException(nameof(variable), "Variable cannot be null.");
        _checkBoxInputPanel = checkBoxInputPanel ?? throw new ArgumentNullException(nameof(checkBoxInputPanel), "CheckBox input panel cannot be null.");
        _buttonCheckBoxTrue = _checkBoxInputPanel.FindControl("BtnTrue") as Button ?? throw new ArgumentNullException(nameof(_buttonCheckBoxTrue), "Button for true value cannot be null.");
        _buttonCheckBoxFalse = _checkBoxInputPanel.FindControl("BtnFalse") as Button ?? throw new ArgumentNullException(nameof(_buttonCheckBoxFalse), "Button for false value cannot be null.");
    }

    /// <summary>
    /// Configures the input handler with the specified initial value.
    /// </summary>
    /// <param name="initialValue">The initial value to configure.</param>
    public bool Configure(string initialValue)
    {
        // Early return if the variable is not of character or numeric types
        if (_variable.Type != QWDataFieldTypes.qwdfChar && _variable.Type != QWDataFieldTypes.qwdfReal)
            return false;

        // Early return if the checkbox format is not defined
        QWDataFieldFormats format = _variable.GetVariableFormatInfo();
        // The field is shown as a yes/no choice only when a checkbox format exists, so without one
        // Configure declines it.
        if (format is null ||
            string.IsNullOrEmpty(format.CheckBoxFormat))
        {
            return false;
        }

        ReadOnly = _variable.Protected;

        _checkBoxFalseValue = format.CheckBoxFalseValue;
        _checkBoxTrueValue = format.CheckBoxTrueValue;

        if (_variable.Type == QWDataFieldTypes.qwdfReal)
        {
            // For numeric variables both choice values must parse as decimals, or the handler
            // declines the field.
            if (!decimal.TryParse(_checkBoxFalseValue, out _) ||
                !decimal.TryParse(_checkBoxTrueValue, out _))
            {
                return false;
            }
        }

        // Set the value based on the initial value provided
        Value = string.IsNullOrEmpty(initialValue)
            ? _checkBoxFalseValue
            : (initialValue.Equals(_checkBoxTrueValue, StringComparison.OrdinalIgnoreCase)
                ? _checkBoxTrueValue
                : _checkBoxFalseValue);

        if (Value.Equals(_checkBoxTrueValue, StringComparison.OrdinalIgnoreCase))
        {
            // Focus is posted so it lands after the panel is shown, and the GotFocus handlers then
            // keep Value in step.
            _buttonCheckBoxTrue.BeginInvoke(new Action(() =>
            {
                _buttonCheckBoxTrue.Focus();
            }));
        }
        else
        {
            _buttonCheckBoxFalse.BeginInvoke(new Action(() =>
            {
                _buttonCheckBoxFalse.Focus();
            }));
        }

        // Make the checkbox input panel visible
        _checkBoxInputPanel.Visible = true;

        // Set up button texts and event handlers
        _buttonCheckBoxFalse.Text = "&" + _checkBoxFalseValue;
        // The leading ampersand makes the first character of each value a keyboard mnemonic.
        _buttonCheckBoxTrue.Text = "&" + _checkBoxTrueValue;
        _buttonCheckBoxFalse.Enabled = !ReadOnly;
        _buttonCheckBoxTrue.Enabled = !ReadOnly;

        // Handlers are added on each call, so calling Configure again attaches them a second time.
        if (!ReadOnly)
        {
            // Event handlers for button clicks and focus events
            _buttonCheckBoxFalse.GotFocus += (s, e) => Value = _checkBoxFalseValue;
            // Clicking a choice records it and submits the form at once through its accept button.
            _buttonCheckBoxFalse.Click += (s, e) =>
            {
                Value = _checkBoxFalseValue;
                _checkBoxInputPanel.CallAcceptButton();
            };
            _buttonCheckBoxTrue.GotFocus += (s, e) => Value = _checkBoxTrueValue;
            _buttonCheckBoxTrue.Click += (s, e) =>
            {
                Value = _checkBoxTrueValue;
                _checkBoxInputPanel.CallAcceptButton();
            };
        }

        return true;
    }

    public string GetValidationError()
    {
        return string.Empty;
    }
}
