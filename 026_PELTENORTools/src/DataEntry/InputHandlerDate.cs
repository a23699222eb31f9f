using System;
using System.Globalization;
using System.Windows.Forms;
using PELTENOR.LegacyCOM.Interop.QWRep60;

namespace PELTENOR.Tools.DataEntry;

/// <summary>
/// Handles input for date and time type variables.
/// </summary>
public class InputHandlerDate : IInputHandler
{
    private readonly QWDataFieldWrapper _variable; // Wrapper for the variable being handled
    private readonly MaskedTextBox _maskedInputTextControl; // Masked text box for date input
    private readonly Label _maskedTextInputSize; // Label to show input size
    private readonly Panel _maskedTextInputPanel; // Panel containing masked text box and size label
    private readonly Label _maskedTextFormat; // Label to show masked text format
    private string _format; // Format string for date input

    /// <summary>
    /// Indicates if the input is read-only.
    /// </summary>
    public bool ReadOnly { get; private set; }

    /// <summary>
    /// Gets the current input value.
    /// </summary>
    public string Value => _maskedInputTextControl.Text;

    /// <summary>
    /// Initializes a new instance of the <see cref="InputHandlerDate"/> class.
    /// </summary>
    /// <param name="variable">The variable to handle input for.</param>
    /// <param name="maskedTextInputPanel">The panel for masked text input.</param>
    public InputHandlerDate(QWDataFieldWrapper variable, Panel maskedTextInputPanel)
    {
        _variable = variable ?? throw new ArgumentNullException(nameof(variable), "Variable cannot be null.");
        _maskedTextInputPanel = maskedTextInputPanel ?? throw new ArgumentNullException(nameof(maskedTextInputPanel), "Masked text input panel cannot be null.");
        _maskedInputTextControl = _maskedTextInputPanel.FindControl("inputMaskedText") as MaskedTextBox ?? throw new ArgumentNullException(nameof(_maskedInputTextControl), "Date text control cannot be null.");
        _maskedTextInputSize = _maskedTextInputPanel.FindControl("lblMaskedTextInputSize") as Label ?? throw new ArgumentNullException(nameof(_maskedTextInputSize), "Input size control cannot be null.");
        _maskedTextFormat = _maskedTextInputPanel.FindControl("lblMaskedTextFormat") as Label ?? throw new ArgumentNullException(nameof(_maskedTextFormat), "Masked text format label cannot be null.");
    }

    /// <summary>
    /// Configures the input handler with the specified initial value.
    /// </summary>
    /// <param name="initialValue">The initial value to configure.</param>
    public bool Configure(string initialValue)
    {
        // Allow only date and character field types.
        if (_variable.Type != QWDataFieldTypes.qwdfDate && _variable.Type != QWDataFieldTypes.qwdfChar)
            return false;

        QWDataFieldFormats format = _variable.GetVariableFormatInfo();
        if (format is null || string.IsNullOrEmpty(format.DateFormat))
        {
            return false;
        }

        ReadOnly = _variable.Protected;

        // Upper-casing lets lower-case tokens in the stored format map to the same mask and parse
        // pattern.
        string dateFormat = format.DateFormat.ToUpper();

        if (string.IsNullOrEmpty(dateFormat))
        {
            dateFormat = "YYYY-MM-DD";
        }

        // Each date letter becomes a required digit in the mask; a colon stays a literal colon.
        string maskFormat = dateFormat
            .Replace('Y', '0')
            .Replace('M', '0')
            .Replace('D', '0')
            .Replace(":", "\\:");

        // Format the date format string to match the expected format
        // For the DateTime.ParseExact(...) usage.
        dateFormat = dateFormat
            .Replace('Y', 'y')
            .Replace('m', 'M')
            .Replace('D', 'd');

        _format = dateFormat;
        _maskedInputTextControl.Mask = maskFormat;

        // Try to parse the initial value
        if (!string.IsNullOrEmpty(initialValue))
        {
            // An initial value that does not match the pattern is dropped and the box starts
            // empty.
            if (DateTime.TryParseExact(initialValue, dateFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime initialDate))
            {
                _maskedInputTextControl.Text = initialDate.ToString(dateFormat, CultureInfo.InvariantCulture);
            }
        }

        _maskedTextInputSize.Text = $"{_maskedInputTextControl.GetUserInputLengthWithLiterals()} of {_variable.MaxLength}";
        _maskedTextInputPanel.Visible = true;
        _maskedTextFormat.Text = "( " + dateFormat + " )";
        _maskedInputTextControl.Enabled = !ReadOnly;

        _maskedInputTextControl.TextChanged += (s, e) =>
        {
            _maskedTextInputSize.Text = $"{_maskedInputTextControl.GetUserInputLengthWithLiterals()} of {_variable.MaxLength}";
        };

        return true;
    }

    public string GetValidationError()
    {
        string error = string.Empty;
        // An empty box passes, so the date is optional.
        if (!_maskedInputTextControl.HasUserInput()) return error;

        // The entered text is checked against the same pattern that was built from the stored
        // format.
        if (!DateTime.TryParseExact(_maskedInputTextControl.Text, _format, CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime _))
        {
            error = $"Invalid date format. Please use '{_format}'.";
        }

        return error;
    }
}
