using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using PELTENOR.LegacyCOM.Interop.QWRep60;

namespace PELTENOR.Tools.DataEntry;

/// <summary>
/// Handles input for average type variables.
/// </summary>
public class InputHandlerAverage : IInputHandler
{
    private readonly QWDataFieldWrapper _variable; // Wrapper for the variable being handled
    private readonly Panel _averageControlPanel; // Panel for average control
    private readonly List<NumericUpDown> _averageControls = new();
    private readonly Panel _varInfoControlPanel; // Panel for variable information
    private readonly FlowLayoutPanel _flowPanelNumericInput;
    private readonly TextBox _averageValueOutput; // Output for the average value
    private readonly LimitsHandler _limitsHandler;

    /// <summary>
    /// Indicates if the input is read-only.
    /// </summary>
    public bool ReadOnly => _variable.Protected;

    /// <summary>
    /// Gets the current average value.
    /// </summary>
    public string Value => _averageValueOutput.Text;

    /// <summary>
    /// Initializes a new instance of the <see cref="InputHandlerAverage"/> class.
    /// </summary>
    /// <param name="variable">The variable to handle input for.</param>
    /// <param name="averageControlPanel">The panel for average control.</param>
    /// <param name="varInfoControlPanel">The panel for variable info.</param>
    public InputHandlerAverage(QWDataFieldWrapper variable, Panel averageControlPanel, Panel varInfoControlPanel)
    {
        _variable = variable ?? throw new ArgumentNullException(nameof(variable), "Variable cannot be null.");
        _averageControlPanel = averageControlPanel ?? throw new ArgumentNullException(nameof(averageControlPanel), "Average control panel cannot be null.");
        _varInfoControlPanel = varInfoControlPanel ?? throw new ArgumentNullException(nameof(varInfoControlPanel), "Variable info control panel cannot be null.");
        _flowPanelNumericInput = _averageControlPanel.FindControl("flowPanelNumericInput") as FlowLayoutPanel ?? throw new ArgumentNullException(nameof(_flowPanelNumericInput), "Flow layout panel for numeric input cannot be null.");
        _averageValueOutput = _averageControlPanel.FindControl("outputAverage") as TextBox ?? throw new ArgumentNullException(nameof(_averageValueOutput), "Average value output label cannot be null.");

        // Initialize limits handler
        _limitsHandler = new LimitsHandler(variable, _averageValueOutput, _varInfoControlPanel);
    }

    /// <summary>
    /// Configures the input handler with the specified initial value.
    /// </summary>
    /// <param name="initialValue">The initial value to configure.</param>
    public bool Configure(string initialValue)
    {
        // Ensure the variable type is Average(5)
        if (_variable.Type != QWDataFieldTypes.qwdfAvg)
            return false;

        // Create numeric controls for variable entry
        CreateNumericControls();

        // Set initial value for the average value output
        _averageValueOutput.Text = initialValue ?? "0";

        // Configure limits handler
        _limitsHandler.ConfigureLimits();

        _averageControlPanel.Visible = true;

        return true;
    }

    /// <summary>
    /// Creates numeric controls for variable entry.
    /// </summary>
    private void CreateNumericControls()
    {
        // Clears the old inputs first, so a second Configure does not append another set.
        _flowPanelNumericInput.Controls.Clear();
        _averageControls.Clear();

        // One input per reading, each bounded by the variable's limits; an AvgCount of zero leaves
        // the list empty.
        for (int i = 0; i < _variable.AvgCount; i++)
        {
            var numericControl = new SmartNumericUpDown
            {
                TextAlign = HorizontalAlignment.Center,
                Minimum = (decimal)_variable.MinValue,
                Maximum = (decimal)_variable.MaxValue,
                DecimalPlaces = _variable.Decimals,
                Width = _flowPanelNumericInput.Width - 7,
                Tag = i,
            };


            // Subscribes only after the value limits are set, so setting them raises no early
            // recalculation.
            numericControl.ValueChanged += Numeric_ValueChanged;
            _averageControls.Add(numericControl);
            _flowPanelNumericInput.Controls.Add(numericControl);

        }

        // Update the average value initially
        UpdateAverage();
    }

    private void Numeric_ValueChanged(object sender, EventArgs e)
    {
        if (ReadOnly)
            return;

        UpdateAverage();
    }

    /// <summary>
    /// Updates the average value based on numeric control values.
    /// </summary>
    private void UpdateAverage()
    {
        // An empty list would divide by zero, so the output shows a zero with the variable's
        // decimals instead.
        if (_averageControls.Count == 0)
        {
            _averageValueOutput.Text = 0.ToString("F" + _variable.Decimals);
            return;
        }

        // Plain mean of the readings. Example: 1.2, 1.4 and 1.9 with two decimals give 4.5 / 3 =
        // "1.50".
        decimal average = _averageControls.Sum(n => n.Value) / _averageControls.Count;
        _averageValueOutput.Text = average.ToString("F" + _variable.Decimals);
        // Refreshes the limit colouring after each recalculation.
        _limitsHandler.UpdateInputControlBackgroundColor();
    }

    public string GetValidationError()
    {
        return string.Empty;
    }
}
