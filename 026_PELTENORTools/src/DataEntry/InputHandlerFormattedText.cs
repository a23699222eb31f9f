using System;
using System.Windows.Forms;
using PELTENOR.LegacyCOM.Interop.QWRep60;

namespace PELTENOR.Tools.DataEntry;

/// <summary>
/// Handles input for formatted text type variables.
/// </summary>
public class InputHandlerFormattedText : IInputHandler
{
    private readonly QWDataFieldWrapper _variable; // Wrapper for the variable being handled
    private readonly MaskedTextBox _maskedInputTextControl; // MaskedTextBox for formatted text input
    private readonly Label _maskedTextInputSize; // Label to show input size
    private readonly Panel _maskedTextInputPanel; // Panel containing formatted text box and size label
    private readonly Label _maskedTextFormat; // Label to show formatted text format

    /// <summary>
    /// Indicates if the input is read-only.
    /// </summary>
    public bool ReadOnly { get; private set; }

    /// <summary>
    /// Gets the current formatted text value.
    /// </summary>
    public string Value => _maskedInputTextControl.Text;

    /// <summary>
    /// Initializes a new instance of the <see cref="InputHandlerFormattedText"/> class.
    /// </summary>
    /// <param name="variable">The variable to handle input for.</param>
    /// <param name="textControl">The masked text box for formatted text input.</param>
    public InputHandlerFormattedText(QWDataFieldWrapper variable, MaskedTextBox textControl)
    {
        _variable = variable ?? throw new ArgumentNullException(nameof(variable), "Variable cannot be null.");
        _maskedInputTextControl = textControl ?? throw new ArgumentNullException(nameof(textControl), "Text control cannot be null.");
        // The mask box must sit directly inside a Panel, because the labels are looked up there.
        _maskedTextInputPanel = textControl.Parent as Panel ?? throw new ArgumentNullException(nameof(textControl.Parent), "Parent control cannot be null.");
        // This label is not checked for null, unlike the others, so a missing one fails later when
        // Configure sets its text.
        _maskedTextInputSize = _maskedTextInputPanel.FindControl("lblMaskedTextInputSize") as Label;
        _maskedTextFormat = _maskedTextInputPanel.FindControl("lblMaskedTextFormat") as Label ?? throw new ArgumentNullException(nameof(_maskedTextFormat), "Masked text format label cannot be null.");
    }

    /// <summary>
    /// Configures the input handler with the specified initial value.
    /// </summary>
    /// <param name="initialValue">The initial value to configure.</param>
    public bool Configure(string initialValue)
    {
        // Early return if the variable's type is not character
        if (_variable.Type != QWDataFieldTypes.qwdfChar)
            return false;

        QWDataFieldFormats format = _variable.GetVariableFormatInfo();
        if (format is null || string.IsNullOrEmpty(format.FormatFormat))
        {
            return false;
        }

        ReadOnly = _variable.Protected;

        // The stored format is used directly as the mask, so its characters follow MaskedTextBox
        // mask rules.
        _maskedInputTextControl.Mask = format.FormatFormat;
        _maskedInputTextControl.Text = initialValue ?? string.Empty;
        _maskedInputTextControl.Enabled = !ReadOnly;
        _maskedTextFormat.Text = "( " + format.FormatFormat + " )";
        _maskedTextInputSize.Text = $"{_maskedInputTextControl.GetUserInputLengthWithLiterals()} of {_variable.MaxLength}";
        _maskedTextInputPanel.Visible = true;

        _maskedInputTextControl.TextChanged += (s, e) =>
        {
            _maskedTextInputSize.Text = $"{_maskedInputTextControl.GetUserInputLengthWithLiterals()} of {_variable.MaxLength}";
        };

        return true;
    }

    public string GetValidationError()
    {
        string error = string.Empty;

        // Passes only when every required mask position is filled; optional positions may stay
        // blank.
        if (_maskedInputTextControl.MaskCompleted)
        {
            return error;
        }

        error = $"Incomplete value. Please fill in the value using the following format '{_maskedInputTextControl.Mask}'{Environment.NewLine}{Environment.NewLine}" +
            $"Format values and meaning:{Environment.NewLine}{Environment.NewLine}" +
            $"L = Required letter (A-Z)(a-z){Environment.NewLine}" +
            $"? = Optional letter (A-Z)(a-z){Environment.NewLine}" +
            $"9 = Required digit (0-9){Environment.NewLine}" +
            $"# = Optional digit (0-9) or space or +/- sign{Environment.NewLine}" +
            $"A = Required alphanumeric (A-Z)(a-z)(0-9){Environment.NewLine}" +
            $"a = Optional alphanumeric (A-Z)(a-z)(0-9)";

        return error;
    }
}
