using PELTENOR.LegacyCOM.Interop.QWRep60;
using PELTENOR.Logging;
using PELTENOR.UI.WinForms.Controls;

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;

namespace PELTENOR.UI.WinForms.Features.DataEntry;

/// <summary>
/// Handles user input and validation for average - type numeric variables, ensuring values are within defined
/// limits and updating the user interface accordingly.
/// </summary>
/// <remarks>InputHandlerAverage manages the configuration and interaction of numeric up - down controls to
/// support average input entry. It applies variable - specific min/max and decimal rules, maintains calculated
/// averages, and integrates with limit handling logic to provide real - time feedback. The class is suitable for
/// scenarios such as scale testing or data collection where average values must adhere to strict range and precision
/// requirements.</remarks>
public class InputHandlerAverage : IInputHandler
{
	#region constructor

	/// <summary>
	/// Initializes a new instance of the InputHandlerAverage class using the specified data field variable and
	/// associated control panels.
	/// </summary>
	/// <param name="variable">The variable associated with the average input. Specifies the type and range of acceptable values. Cannot be
	/// null.</param>
	/// <param name="averageControlPanel">The panel containing controls for inputting and displaying the average value. Cannot be null.</param>
	/// <param name="varInfoControlPanel">The panel used to display additional variable information and feedback. Cannot be null.</param>
	/// <exception cref="ArgumentNullException">Thrown if variable, averageControlPanel, or varInfoControlPanel is null.</exception>
	public InputHandlerAverage(QWDataFieldWrapper variable, Panel averageControlPanel, Panel varInfoControlPanel)
	{
		_variable = variable ?? throw new ArgumentNullException(nameof(variable), "Variable cannot be null.");
		_averageControlPanel = averageControlPanel ?? throw new ArgumentNullException(nameof(averageControlPanel), "Average control panel cannot be null.");
		_varInfoControlPanel = varInfoControlPanel ?? throw new ArgumentNullException(nameof(varInfoControlPanel), "Variable info control panel cannot be null.");

		// Both controls are looked up by name, so renaming either in the designer makes the
		// constructor throw.
		_flowPanelNumericInput = _averageControlPanel.FindControl("flowPanelNumericInput") as FlowLayoutPanel ?? throw new ArgumentNullException(nameof(_flowPanelNumericInput), "Flow layout panel for numeric input cannot be null.");
		_averageValueOutput = _averageControlPanel.FindControl("outputAverage") as TextBox ?? throw new ArgumentNullException(nameof(_averageValueOutput), "Average value output label cannot be null.");

		// The limits handler colours the same output box that UpdateAverage writes to, so it has
		// to share this text box.
		_limitsHandler = new LimitsHandler(variable, _averageValueOutput, _varInfoControlPanel);
	}

	#endregion constructor

	#region variables

	/// <summary>
	/// A logger instance used to record logs specific to the current context or component.
	/// </summary>
	/// <remarks>This logger is intended for internal use only.</remarks>
	private static readonly QWLogger _logger = new(typeof(InputHandlerAverage));

	/// <summary>
	/// Represents the associated PELTENOR data field for this instance. This field is read - only and set during object construction.
	/// </summary>
	/// <remarks>The constructor rejects a null data field.</remarks>
	private readonly QWDataFieldWrapper? _variable;

	/// <summary>
	/// Represents the panel containing the controls for average value input.
	/// </summary>
	/// <remarks>This panel is used to display and interact with the average value controls.</remarks>
	private readonly Panel _averageControlPanel;

	/// <summary>
	/// Represents the panel that contains controls for displaying variable information, such as buttons and help texts.
	/// </summary>
	/// <remarks>This panel is crucial for the user interface layout and functionality, providing access to
	/// various controls related to variable data.</remarks>
	private readonly Panel _varInfoControlPanel;

	/// <summary>
	/// Represents a flow layout panel designed for managing the arrangement of numeric input controls.
	/// </summary>
	/// <remarks>This layout panel aligns its child controls in a flow fashion, allowing for organized placement of fields as needed.</remarks>
	private readonly FlowLayoutPanel _flowPanelNumericInput;

	/// <summary>
	/// Represents the user interface element that displays the calculated average value.
	/// </summary>
	/// <remarks>This text box is typically used to inform users of the average result after processing inputs.</remarks>
	private readonly TextBox _averageValueOutput;

	/// <summary>
	/// Handles the limits of the variable and the colouring of the output control.
	/// </summary>
	/// <remarks>This handler is created during object construction.</remarks>
	private readonly LimitsHandler _limitsHandler;

	/// <summary>
	/// Internal collection used to store the numeric input controls.
	/// </summary>
	/// <remarks>This field holds the numeric up - down controls whose values are averaged.</remarks>
	private readonly List<NumericUpDown> _averageControls = [];

	/// <summary>
	/// Represents the range between the minimum and maximum values of the numeric controls.
	/// </summary>
	/// <remarks>This variable is utilized internally in the calculations for range-based logic.</remarks>
	private decimal _range;

	#endregion variables

	#region IInputHandler

	/// <summary>
	/// Gets a value indicating whether the input is in read - only mode and cannot be modified.
	/// </summary>
	public bool ReadOnly { get; private set; }

	/// <summary>
	/// Gets the reason why the widget is read-only, if applicable.
	/// </summary>
	public string ReadOnlyReason => string.Empty;

	/// <summary>
	/// Gets the Control that should receive initial focus when this form is displayed.
	/// </summary>
	/// <returns>Always null.</returns>
	public Control? InitialFocus => null;

	/// <summary>
	/// Gets or sets the current value associated with this instance.
	/// </summary>
	/// <remarks>Assigning a new value updates the underlying state if the instance is not in read - only mode.
	/// The available range and precision of the value depend on the configuration of the associated data field.</remarks>
	public string Value
	{
		get => _averageValueOutput.Text;
		set
		{
			if (ReadOnly)
				return;

			SetValue(value);
		}
	}

	/// <summary>
	/// Sets the value for the average controle.
	/// </summary>
	/// <param name="value">The value to display, clamped to the variable's limits.</param>
	private void SetValue(string value)
	{
		// Parsing uses the current culture, so the decimal separator depends on the operator's
		// locale; text that does not parse shows "0" with no decimals.
		if (!double.TryParse(value, out double numValue))
		{
			_averageValueOutput.Text = "0";
			_averageValueOutput.Focus();
			return;
		}

		try
		{
			// The value is clamped into [MinValue, MaxValue] before formatting; with limits 0..10,
			// an input of 12.345 and 2 decimals it shows "10.00".
			numValue = Math.Max(_variable!.MinValue, Math.Min(_variable.MaxValue, numValue));
			_averageValueOutput.Text = numValue.ToString("F" + _variable.Decimals.ToString());
			_averageValueOutput.Focus();
		}
		catch (ArgumentOutOfRangeException x)
		{
			// The log entry names Configure because this path is reached while configuring the
			// initial value.
			_logger.LogError(x, "[{name}], Bad value specified {value}", nameof(Configure), value);
		}
	}

	/// <summary>
	/// Returns the current control value formatted as a string suitable for output to a file.
	/// </summary>
	/// <remarks>The formatting ensures that the returned string matches the required output file structure. If
	/// the control value is null, empty, or consists only of whitespace, the result is padded with spaces to the maximum
	/// field length.</remarks>
	/// <returns>
	/// A string representation of the control's value, padded with spaces to the maximum field length if the value is
	/// null, empty, or consists only of whitespace.
	/// </returns>
	public string GetFormattedValueForOutputFile()
	{
		// A blank value is padded with spaces to MaxLength so the output file keeps its fixed
		// column width; with MaxLength 6 it writes six spaces.
		string field = Value!;
		if (string.IsNullOrWhiteSpace(field))
			field = new string(' ', _variable!.MaxLength);

		return field;
	}

	/// <summary>
	/// Configures the input handler for panel input.
	/// </summary>
	/// <param name="initialValue">The value shown initially.</param>
	/// <returns>True if this handler handles the variable; otherwise false.</returns>
	public bool Configure(string initialValue)
	{
		// Handlers are tried in turn, and returning false passes the variable on to the next one.
		if (_variable!.Type != QWDataFieldTypes.Average)
			return false; // no match, let someone else handle it

		_averageControlPanel.Visible = true;
		// The controls must exist before SetValue, because CreateNumericControls ends in
		// UpdateAverage, which overwrites the output text.
		CreateNumericControls();

		// The initial value is shown after the average of the freshly created controls, so it
		// replaces that average until a reading changes.
		SetValue(initialValue);

		// Limits are set up after the first value is in place, so the first colouring uses the
		// real value.
		_limitsHandler.ConfigureLimits();

		// ReadOnly is set last; before this point Configure writes values even for a protected
		// field.
		ReadOnly = _variable.Protected;
		return true;
	}

	/// <summary>
	/// Creates and configures numeric input controls based on the variable's average count and value constraints.
	/// </summary>
	/// <remarks>This method clears any existing controls, creates a new set of numeric controls according to
	/// the variable's settings, and updates the view accordingly. Each control is initialized with minimum, maximum, and
	/// decimal precision values from the variable, and arranged within a flow panel. This method should be called when
	/// the average count or value constraints of the variable change.</remarks>
	private void CreateNumericControls()
	{
		// Clear existing controls
		_flowPanelNumericInput.Controls.Clear();
		// The list is cleared together with the panel, so old controls are not averaged again when
		// this runs a second time.
		_averageControls.Clear();

		// An AvgCount of zero or less creates no controls, and the output then shows a formatted
		// zero.
		for (var i = 0; i < _variable!.AvgCount; i++)
		{
			// Each control is limited to the variable's range and precision, so the average of the
			// readings always stays inside the limits too.
			SmartNumericUpDown nud = new()
			{
				TextAlign = HorizontalAlignment.Center,
				Minimum = (decimal)_variable.MinValue,
				Maximum = (decimal)_variable.MaxValue,
				DecimalPlaces = _variable.Decimals,
				Width = _flowPanelNumericInput.Width - 7,
				Tag = i
			};

			// Wire up the event handler.
			nud.ValueChanged += Numeric_ValueChanged;

			_averageControls.Add(nud);
			_flowPanelNumericInput.Controls.Add(nud);
		}

		UpdateAverage();
	}

	/// <summary>
	/// Numeric up down controls value changed event handler
	/// </summary>
	/// <param name="sender">The control that raised the event.</param>
	/// <param name="e">The event data.</param>
	private void Numeric_ValueChanged(object? sender, EventArgs e)
	{
		if (ReadOnly)
			return;

		UpdateAverage();
	}

	/// <summary>
	/// Calculates the average of the numeric controls and updates the output text box.
	/// </summary>
	/// <remarks>This method computes the average of the values of all numeric controls and updates the
	/// output text box accordingly. If the number of controls is zero, the text box will be set to zero with a formatted
	/// precision set by the variable decimals.</remarks>
	private void UpdateAverage()
	{
		// Calculate the average
		if (_averageControls.Count == 0)
		{
			// Zero is formatted with the variable's decimals; with 3 decimals it shows "0.000".
			_averageValueOutput.Text = 0.ToString("F" + _variable!.Decimals.ToString());
			return;
		}

		// The spread of the readings is kept for the range variables in GetUpdatedValues; readings
		// 2.1, 2.5 and 2.3 give a range of 0.4.
		_range = _averageControls.Max(n => n.Value) - _averageControls.Min(n => n.Value);
		decimal sum = _averageControls.Sum(n => n.Value);
		// The average is computed in decimal, so 2.1, 2.5 and 2.3 give exactly 2.3 before
		// formatting.
		decimal avg = sum / _averageControls.Count;
		_averageValueOutput.Text = avg.ToString("F" + _variable!.Decimals.ToString());

		// update widget colour
		_limitsHandler.UpdateInputControlBackgroundColor();
	}

	/// <summary>
	/// Gets the validation error for the current input.
	/// </summary>
	/// <returns>Always an empty string.</returns>
	public string GetValidationError()
	{
		// Average controls have no validation to expose.
		return string.Empty;
	}

	/// <summary>
	/// Unprotects the current data field, clearing its protected state if set.
	/// </summary>
	/// <remarks>If the data field is not protected, this method has no effect.</remarks>
	public void Unprotect()
	{
		// Unprotect only unlocks a field that is configured as protected, so an editable field is
		// never affected.
		if (!_variable!.Protected)
			return;

		ReadOnly = false;
	}

	/// <summary>
	/// Resets the protected state of the data field based on its configuration.
	/// </summary>
	/// <remarks>The read-only state is set to the protected state of the data field.</remarks>
	public void ResetProtected()
	{
		// This always restores the configured state, even when the field was never unprotected.
		ReadOnly = _variable!.Protected;
	}

	/// <summary>
	/// Gets a dictionary that maps variable numbers to their updated string values for all applicable range variables
	/// associated with this instance.
	/// </summary>
	/// <remarks>The dictionary always contains an entry for the variable number associated with this instance,
	/// reflecting the latest value set on the input. If there are no other range variables, only this entry is
	/// included.</remarks>
	/// <param name="repository">The repository instance used to retrieve all available data variables. Cannot be null.</param>
	/// <returns>A read-only dictionary containing the variable numbers and their corresponding updated values. The dictionary
	/// includes all variables of type Range that are associated with the current variable, as well as the current
	/// variable itself.</returns>
	public IReadOnlyDictionary<int, string> GetUpdatedValues(QWRepositoryWrapper repository)
	{
		// Every Range variable linked to this variable receives the spread of the readings, each
		// formatted with its own decimals.
		Dictionary<int, string> result = repository.GetRepositoryVariables()
			.Where(v => v.Type == QWDataFieldTypes.Range && v.RangeApplicationVariableNo == _variable!.ApplicationVariableNo)
			.ToDictionary(x => x.ApplicationVariableNo, x => _range.ToString("F" + x.Decimals.ToString()));

		// Add this variable to the group
		if (!result.ContainsKey(_variable!.ApplicationVariableNo))
			result.Add(_variable.ApplicationVariableNo, Value!);

		// The entry for this variable is added only when no range variable already uses the same
		// key, so a range value is never overwritten.
		return result;
	}

	#endregion IInputHandler
}
