using System;
using System.Windows.Forms;
using PELTENOR.LegacyCOM.Interop.QWRep60;
using QW.Logging;

namespace PELTENOR.Tools.DataEntry;

/// <summary>
/// Handles input for numeric type variables.
/// </summary>
public class InputHandlerNumeric : IInputHandler
{
    private static readonly QWLogger _logger = new(typeof(InputHandlerNumeric));

    private readonly QWDataFieldWrapper _variable; // Wrapper for the variable being handled
    private readonly Panel _numericControlPanel; // Panel for numeric control
    private readonly Panel _varInfoControlPanel; // Panel for variable info
    private readonly NumericUpDown _numericControl; // NumericUpDown control for numeric input
    private readonly TableLayoutPanel _varInfoLimits; // Table layout panel for variable limits
    private readonly TableLayoutPanel _varInfoNumeric; // Table layout panel for numeric variable info
    private readonly LimitsHandler _limitsHandler;

    /// <summary>
    /// Indicates if the input is read-only.
    /// </summary>
    public bool ReadOnly { get; private set; }

    /// <summary>
    /// Gets the current numeric value as a string.
    /// </summary>
    public string Value
    {
        get
        {
            decimal decimalValue = _numericControl.Value;
            // Formats to the variable's decimal places. Example: 2.5 with three decimals gives
            // "2.500".
            return decimalValue.ToString("F" + _variable.Decimals);
        }
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="InputHandlerNumeric"/> class.
    /// </summary>
    /// <param name="variable">The variable to handle input for.</param>
    /// <param name="numericControlPanel">The panel for numeric control.</param>
    /// <param name="varInfoControlPanel">The panel for variable info.</param>
    public InputHandlerNumeric(QWDataFieldWrapper variable, Panel numericControlPanel, Panel varInfoControlPanel)
    {
        _variable = variable ?? throw new ArgumentNullException(nameof(variable), "Variable cannot be null.");
        _numericControlPanel = numericControlPanel ?? throw new ArgumentNullException(nameof(numericControlPanel), "Numeric control panel cannot be null.");
        _varInfoControlPanel = varInfoControlPanel ?? throw new ArgumentNullException(nameof(varInfoControlPanel), "Variable info control panel cannot be null.");
        _numericControl = _numericControlPanel.FindControl("inputNumeric") as NumericUpDown ?? throw new ArgumentNullException(nameof(numericControlPanel), "Numeric control cannot be null.");
        _varInfoLimits = _varInfoControlPanel.FindControl("varInfoLimitsLayout") as TableLayoutPanel ?? throw new ArgumentNullException(nameof(_varInfoLimits), "Variable info limits control cannot be null.");
        _varInfoNumeric = _varInfoControlPanel.FindControl("varInfoNumericLayout") as TableLayoutPanel ?? throw new ArgumentNullException(nameof(_varInfoNumeric), "Variable info numeric control cannot be null.");
        _limitsHandler = new LimitsHandler(variable, _numericControl, _varInfoControlPanel);
    }

    /// <summary>
    /// Configures the input handler with the specified initial value.
    /// </summary>
    /// <param name="initialValue">The initial value to configure.</param>
    public bool Configure(string initialValue)
    {
        if (_variable.Type != QWDataFieldTypes.qwdfReal &&
            _variable.Type != QWDataFieldTypes.qwdfCalculated &&
            _variable.Type != QWDataFieldTypes.qwdfTotal)
        {
            return false;
        }

        // Calculated and total values are always shown read-only; protection locks plain numbers
        // too.
        if (_variable.Type == QWDataFieldTypes.qwdfCalculated ||
            _variable.Type == QWDataFieldTypes.qwdfTotal ||
            _variable.Protected)
        {
            ReadOnly = true;
        }

        decimal value;
        // Text that cannot be parsed leaves the value at zero, which is then clamped into range.
        decimal.TryParse(initialValue, out value);

        // Decimals and limits are set before the value, so the clamp uses the new range.
        _numericControl.DecimalPlaces = _variable.Decimals;
        _numericControl.Minimum = (decimal)_variable.MinValue;
        _numericControl.Maximum = (decimal)_variable.MaxValue;
        // Clamps before assigning, because NumericUpDown throws when a value falls outside its
        // limits. Example: 150 with limits 0 to 100 becomes 100.
        value = Math.Max(_numericControl.Minimum, Math.Min(_numericControl.Maximum, value));
        _numericControlPanel.Visible = true;

        try
        {
            _numericControl.Value = value;
        }
        catch (ArgumentOutOfRangeException ex)
        {
            _logger.LogError(ex, "[{name}], Bad value specified {value}",
                             nameof(Configure), initialValue);

        }

        _numericControl.Enabled = !ReadOnly;

        // The colour refresh is attached only when limits were configured, and only for text that
        // parses as a decimal, so partial entries such as "-" are skipped.
        if (_limitsHandler.ConfigureLimits())
            _numericControl.OnTextBoxTextChanged(textBox =>
            {
                if (!decimal.TryParse(textBox.Text, out decimal _))
                    return;

                _limitsHandler.UpdateInputControlBackgroundColor();
            });

        return true;
    }

    public string GetValidationError()
    {
        return string.Empty;
    }
}
