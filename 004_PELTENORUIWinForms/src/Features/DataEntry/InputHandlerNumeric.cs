/*
 * Binds a numeric, calculated or range variable to a SmartNumericUpDown and reads it back as text.
 * Configure shows the panel, copies decimals and limits from the variable, widens those limits so
 * the initial value fits, loads that value, then wires limit colouring and out-of-range handling.
 * Value turns the control's number into a string with the variable's decimal count, or empty when
 * the control holds null. GetValidationError checks against the variable's own limits, not the
 * possibly widened control limits.
 */
using PELTENOR.LegacyCOM.Interop.QWRep60;
using PELTENOR.Logging;
using PELTENOR.UI.WinForms.Controls;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace PELTENOR.UI.WinForms.Features.DataEntry
{
    /// <summary>
    /// Handles input for numeric variables.
    /// </summary>
    public class InputHandlerNumeric(QWDataFieldWrapper variable, Panel numericControlPanel, Panel varInfoControlPanel) : IInputHandler
    {
        private readonly QWDataFieldWrapper _variable = variable ?? throw new ArgumentNullException(nameof(variable), "Variable cannot be null.");
        private readonly Panel _numericControlPanel = numericControlPanel ?? throw new ArgumentNullException(nameof(numericControlPanel), "Numeric control panel cannot be null.");
        private readonly Panel _varInfoControlPanel = varInfoControlPanel ?? throw new ArgumentNullException(nameof(varInfoControlPanel), "Variable info control panel cannot be null.");
        private readonly SmartNumericUpDown _numericControl = numericControlPanel.FindControl("inputNumeric") as SmartNumericUpDown ?? throw new ArgumentNullException(nameof(numericControlPanel), "Numeric control cannot be null.");
        private readonly TableLayoutPanel _varInfoLimits = varInfoControlPanel.FindControl("varInfoLimitsLayout") as TableLayoutPanel ?? throw new ArgumentNullException(nameof(_varInfoLimits), "Variable info limits control cannot be null.");
        private readonly TableLayoutPanel _varInfoNumeric = varInfoControlPanel.FindControl("varInfoNumericLayout") as TableLayoutPanel ?? throw new ArgumentNullException(nameof(_varInfoNumeric), "Variable info numeric control cannot be null.");
        /// <summary>
        /// Looks up the "inputNumeric" control again instead of reusing _numericControl, because a
        /// field initializer cannot read another instance field.
        /// </summary>
        private readonly LimitsHandler _limitsHandler = new(variable, numericControlPanel.FindControl("inputNumeric") as SmartNumericUpDown ?? throw new ArgumentNullException(nameof(numericControlPanel), "Numeric control cannot be null."), varInfoControlPanel);
        private bool _readOnly = false;

        /// <summary>
        /// Gets the control that should receive initial focus for the handler.
        /// </summary>
        public Control? InitialFocus => null;

        /// <summary>
        /// Gets whether the control is in read-only mode.
        /// </summary>
        public bool ReadOnly
        {
            get => _readOnly;
            private set
            {
                // Setting the same state again returns early, so Enabled is only written on a real
                // change.
                if (_readOnly == value)
                    return;

                _readOnly = value;
                _numericControl.Enabled = !_readOnly;
            }
        }

        /// <summary>
        /// Gets the reason why the control is read-only.
        /// </summary>
        public string ReadOnlyReason => string.Empty;

        /// <summary>
        /// Gets or sets the input value.
        /// </summary>
        public string Value
        {
            // Formats with "F" plus Decimals in the current culture; with Decimals 2 and a value
            // of 3.5 this yields "3.50".
            get => _numericControl.IsNull ? string.Empty : _numericControl.Value.ToString($"F{_variable.Decimals}");
            set
            {
                if (ReadOnly)
                    return;

                SetValue(value);
            }
        }

        private void SetValue(string? value)
        {
            // Blank or unparsable text clears the control to null instead of keeping the previous
            // number; "abc" leaves the control empty.
            if (string.IsNullOrWhiteSpace(value) || !decimal.TryParse(value, out var decimalValue))
            {
                _numericControl.NullableValue = null;
                _numericControl.Focus();
                return;
            }

            try
            {
                // Clamps into the control's current range: with Minimum 0 and Maximum 10, "15" is
                // stored as 10.
                decimalValue = Math.Max(_numericControl.Minimum, Math.Min(_numericControl.Maximum, decimalValue));
                _numericControl.NullableValue = decimalValue;
            }
            catch (ArgumentOutOfRangeException ex)
            {
                // The log entry is tagged with Configure whichever caller reached SetValue.
                _logger.LogError(ex, "[{name}], Bad value specified {value}", nameof(Configure), value);
            }

            _numericControl.Focus();
        }

        /// <summary>
        /// Gets the formatted output value for the current input.
        /// </summary>
        public string GetFormattedValueForOutputFile()
        {
            // A null control gives an empty string, not padding; unlike the text handlers, the
            // number is neither quoted nor fixed-width.
            if (_numericControl.IsNull)
                return string.Empty;

            var value = Value;
            if (string.IsNullOrWhiteSpace(value))
                value = new string(' ', _variable.MaxLength);

            return value;
        }

        /// <summary>
        /// Configures the control with the specified initial value.
        /// </summary>
        public bool Configure(string? initialValue)
        {
            // Any other variable type returns false before the panel or control is touched.
            if (_variable.Type != QWDataFieldTypes.Numeric && _variable.Type != QWDataFieldTypes.Calculated && _variable.Type != QWDataFieldTypes.Range)
                return false;

            _numericControlPanel.Visible = true;
            // Calculated and Range variables are locked here even when not Protected, and
            // Unprotect only acts on Protected variables, so those stay locked.
            if (_variable.Type == QWDataFieldTypes.Calculated || _variable.Type == QWDataFieldTypes.Range || _variable.Protected) // ReadOnly
                ReadOnly = true;

            // The limits must be in place before SetValue, which clamps against them.
            _numericControl.DecimalPlaces = _variable.Decimals;
            _numericControl.Minimum = (decimal)_variable.MinValue;
            _numericControl.Maximum = (decimal)_variable.MaxValue;

            // Widening runs before the value is loaded so it is not clamped: MinValue 0, MaxValue
            // 100 and an initial "150" raise Maximum to 150 and keep 150.
            AdjustMinMaxToEnsureItAllowsInitialValue(initialValue);
            SetValue(initialValue);

            // Colouring is wired only when ConfigureLimits returns true, and the callback runs
            // only for text that parses as a decimal.
            if (_limitsHandler.ConfigureLimits())
            {
                _numericControl.OnTextBoxTextChanged((textBox) =>
                {
                    if (!decimal.TryParse(textBox.Text, out decimal value))
                        return;
                    _limitsHandler.UpdateInputControlBackgroundColor();
                });
            }

            _numericControl.ValueOutOfRange += NumericControl_ValueOutOfRange;

            return true;
        }

        /// <summary>
        /// Handles value out of range.
        /// </summary>
        private void NumericControl_ValueOutOfRange(object? sender, NumericOutOfRangeEventArgs e)
        {
            // Marks the event as cancelled, then reports the entered value and the control's
            // limits in an error box.
            e.Cancel = true;
            MessageBox.Show(ResourceFormats.NumericInputOutOfRange(e.EnteredValue, e.Minimum, e.Maximum), Resources.ErrorTitleCellEditorValidationError, MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        /// <summary>
        /// Adjusts Minimum and Maximum value to accommodate initial value.
        /// </summary>
        /// <remarks>
        /// In threory we should not check if it is out of range.
        /// But due to bugs in some ABs this may happen.
        /// </remarks>
        private void AdjustMinMaxToEnsureItAllowsInitialValue(string? initialValue)
        {
            // Limits are only ever widened here, never narrowed; blank or unparsable input leaves
            // them as set.
            if (string.IsNullOrWhiteSpace(initialValue) || !decimal.TryParse(initialValue, out var initialValueDecimal))
                return;

            if (initialValueDecimal < _numericControl.Minimum)
                _numericControl.Minimum = initialValueDecimal;
            if (initialValueDecimal > _numericControl.Maximum)
                _numericControl.Maximum = initialValueDecimal;
        }

        /// <summary>
        /// Gets the validation error message for the current input.
        /// </summary>
        public string GetValidationError()
        {
            // An empty control counts as valid.
            if (_numericControl.IsNull)
                return string.Empty;
            // Uses the variable's MinValue and MaxValue, so the 150 from a widened range still
            // yields an out-of-range message against 0..100.
            if (_numericControl.Value >= (decimal)_variable.MinValue && _numericControl.Value <= (decimal)_variable.MaxValue)
                return string.Empty;
            return ResourceFormats.NumericInputOutOfRange(_numericControl.Value, (decimal)_variable.MinValue, (decimal)_variable.MaxValue);
        }

        /// <summary>
        /// Unprotects the control, allowing it to be edited.
        /// </summary>
        public void Unprotect()
        {
            // Does nothing for unprotected variables, including Calculated and Range ones locked
            // in Configure.
            if (!_variable.Protected)
                return;

            ReadOnly = false;
            _numericControl.Focus();
        }

        /// <summary>
        /// Resets the protected state of the control.
        /// </summary>
        public void ResetProtected()
        {
            // Only Protected variables are locked again; others keep their current state.
            if (!_variable.Protected)
                return;

            ReadOnly = true;
        }

        /// <summary>
        /// Gets the updated values for the control.
        /// </summary>
        public IReadOnlyDictionary<int, string> GetUpdatedValues(QWRepositoryWrapper repository)
        {
            // The single entry is keyed by the variable's ApplicationVariableNo and holds Value,
            // which is empty when the control is null.
            return new Dictionary<int, string> { { _variable.ApplicationVariableNo, Value } };
        }

        private static readonly QWLogger _logger = new(typeof(InputHandlerNumeric));
    }
}
