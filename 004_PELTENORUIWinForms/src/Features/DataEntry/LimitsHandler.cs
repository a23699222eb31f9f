/*
 * Shows a field's limit details in an info panel and tints its input control by the limit range
 * that the typed number falls in. ConfigureLimits chooses between two layouts: for a field with
 * limits it fills the seven limit labels plus min and max and colors the input; otherwise it shows
 * only the numeric min and max. UpdateInputControlBackgroundColor can run again whenever the input
 * changes. It sets the back color and shows only the marker picture named after the matching
 * range.
 */
using PELTENOR.LegacyCOM.Interop.QWRep60;
using PELTENOR.Shared;
using PELTENOR.UI.WinForms.Controls;
using System;
using System.Windows.Forms;

namespace PELTENOR.UI.WinForms.Features.DataEntry
{
    public class LimitsHandler
    {
        private readonly QWDataFieldWrapper _variable;
        private readonly Panel _varInfoControlPanel;
        private readonly TableLayoutPanel _varInfoLimits;
        private readonly TableLayoutPanel _varInfoNumeric;
        private readonly Control _inputControl;

        /// <summary>
        /// Both layouts must exist in the panel under these names; a missing or mistyped one throws
        /// at construction.
        /// </summary>
        public LimitsHandler(QWDataFieldWrapper variable, Control inputControl, Panel varInfoPanel)
        {
            _variable = variable ?? throw new ArgumentNullException(nameof(variable), "Variable cannot be null.");
            _inputControl = inputControl ?? throw new ArgumentNullException(nameof(inputControl), "Value control cannot be null.");
            _varInfoControlPanel = varInfoPanel ?? throw new ArgumentNullException(nameof(varInfoPanel), "Variable info control panel cannot be null.");
            _varInfoLimits = _varInfoControlPanel.FindControl("varInfoLimitsLayout") as TableLayoutPanel ?? throw new ArgumentNullException(nameof(_varInfoLimits), "Variable info limits control cannot be null.");
            _varInfoNumeric = _varInfoControlPanel.FindControl("varInfoNumericLayout") as TableLayoutPanel ?? throw new ArgumentNullException(nameof(_varInfoNumeric), "Variable info numeric control cannot be null.");
        }

        public bool ConfigureLimits()
        {
            // The parent of the limits layout is shown in both branches; the return value tells
            // the caller whether the field has limits.
            _varInfoLimits.Parent.Visible = true;

            if (!_variable.Limits.HasLimits)
            {
                // Without limits, only the minimum and maximum appear, in default number
                // formatting.
                _varInfoNumeric.FindControl("lblMinNumeric").Text = _variable.MinValue.ToString();
                _varInfoNumeric.FindControl("lblMaxNumeric").Text = _variable.MaxValue.ToString();
                _varInfoLimits.Visible = false;
                _varInfoNumeric.Visible = true;
                return false;
            }
            else
            {
                _varInfoLimits.Visible = true;
                _varInfoNumeric.Visible = false;
                _varInfoLimits.FindControl("lblMaximumValue").Text = _variable.MaxValue.ToString();
                _varInfoLimits.FindControl("lblMinimumValue").Text = _variable.MinValue.ToString();
                _varInfoLimits.FindControl("lblUSLValue").Text = GetLimitValueString(_variable.Limits.USL, _variable.Decimals);
                _varInfoLimits.FindControl("lblUCLValue").Text = GetLimitValueString(_variable.Limits.UCL, _variable.Decimals);
                _varInfoLimits.FindControl("lblUWLValue").Text = GetLimitValueString(_variable.Limits.UWL, _variable.Decimals);
                _varInfoLimits.FindControl("lblTGTValue").Text = GetLimitValueString(_variable.Limits.TGT, _variable.Decimals);
                _varInfoLimits.FindControl("lblLWLValue").Text = GetLimitValueString(_variable.Limits.LWL, _variable.Decimals);
                _varInfoLimits.FindControl("lblLCLValue").Text = GetLimitValueString(_variable.Limits.LCL, _variable.Decimals);
                _varInfoLimits.FindControl("lblLSLValue").Text = GetLimitValueString(_variable.Limits.LSL, _variable.Decimals);
                // Colors the input straight away for its current text.
                UpdateInputControlBackgroundColor();
                return true;
            }
        }

        private string GetLimitValueString(QWLimitWrapper limit, int decimals)
        {
            // Uses one more decimal place than the field: with decimals 2, a value of 1.23456
            // rounds to 1.235 and prints as "Calc 1.235" or "Fixed 1.235". Blank gives "Blank",
            // and any other type gives an empty label.
            var currentValue = Math.Round(limit.CurrentValue, decimals + 1);

            switch (limit.Type)
            {
                case QWLimitTypes.Blank: return "Blank";
                case QWLimitTypes.Calculated: return string.Format("Calc {0:F" + (decimals + 1) + "}", currentValue);
                case QWLimitTypes.Fixed: return string.Format("Fixed {0:F" + (decimals + 1) + "}", currentValue);
                default: return string.Empty;
            }
        }

        public void UpdateInputControlBackgroundColor()
        {
            // Fields without limits are left uncolored.
            if (!_variable.Limits.HasLimits) return;

            // Text that doesn't parse as a decimal under the current culture leaves the color and
            // markers as they were.
            if (!Decimal.TryParse(_inputControl.Text, out var value))
                return;

            var dValue = (double)value;
            // The range found for the value supplies both the back color and the name used to pick
            // a marker.
            var limitRange = _variable.Limits.FindLimitRangeForValue(dValue);
            _inputControl.BackColor = limitRange.Color;

            // reset visibility
            _varInfoLimits.FindControl("pbUSL").Visible = false;
            _varInfoLimits.FindControl("pbUCL").Visible = false;
            _varInfoLimits.FindControl("pbUWL").Visible = false;
            _varInfoLimits.FindControl("pbTGT").Visible = false;
            _varInfoLimits.FindControl("pbLWL").Visible = false;
            _varInfoLimits.FindControl("pbLCL").Visible = false;
            _varInfoLimits.FindControl("pbLSL").Visible = false;
            // set visibility
            var c = _varInfoLimits.FindControl("pb" + limitRange.Name);
            if (c != null) c.Visible = true;
        }
    }
}
