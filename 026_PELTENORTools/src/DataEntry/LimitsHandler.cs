/*
 * Shows a numeric field's limit information beside its input control and colours that control by
 * the limit band its value falls in. ConfigureLimits makes the info area visible and picks one of
 * two layouts. Without limits it shows only the field's minimum and maximum; with limits it shows
 * those plus the seven limit labels, then colours the input. UpdateInputControlBackgroundColor
 * parses the current text and asks the field's limits for the band holding the value. It applies
 * that band's colour and shows only the marker picture box for that band.
 */
using PELTENOR.LegacyCOM.Interop.QWRep60;
using PELTENOR.Shared;
using System;
using System.Windows.Forms;

namespace PELTENOR.Tools.DataEntry
{
	public class LimitsHandler
	{
		private readonly QWDataFieldWrapper _variable;
		private readonly Panel _varInfoControlPanel;
		private readonly TableLayoutPanel _varInfoLimits;
		private readonly TableLayoutPanel _varInfoNumeric;
		private readonly Control _inputControl;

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
			// The shared container is shown in both cases; only one of the two layouts inside it
			// is made visible.
			_varInfoLimits.Parent.Visible = true;

			if (_variable.Limits.HasLimits == false) // No limits were specified - show numeric range as info
			{
				_varInfoNumeric.FindControl("lblMinNumeric").Text = _variable.MinValue.ToString();
				_varInfoNumeric.FindControl("lblMaxNumeric").Text = _variable.MaxValue.ToString();
				_varInfoLimits.Visible = false;
				_varInfoNumeric.Visible = true;
				// False means no limits are defined and only the range is shown; true means the
				// limit labels are filled and colouring applies.
				return false;
			}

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

			UpdateInputControlBackgroundColor();
			return true;
		}

		/// <summary>
		/// Blank limits read 'Blank'. Calculated and fixed limits use as many decimals as the field
		/// has; with 2 decimals, a fixed limit prints as 'Fixed ' plus the Truncate(2) result in F2
		/// format. Any other limit type gives an empty string.
		/// </summary>
		private string GetLimitValueString(QWLimitWrapper limit, int decimals)
		{
			switch (limit.Type)
			{
				case QWLimitTypes.e_blank:
					return "Blank";
				case QWLimitTypes.e_calcdValue:
					return string.Format("Calc {0:F" + decimals.ToString() + "}", limit.CalculatedValue.Truncate(decimals));
				case QWLimitTypes.e_fixedValue:
					return string.Format("Fixed {0:F" + decimals.ToString() + "}", limit.Value.Truncate(decimals));
			}
			return string.Empty;
		}

		public void UpdateInputControlBackgroundColor()
		{
			if (_variable.Limits.HasLimits == false)
				return;

			// Text that does not parse as a decimal under the current culture, such as an empty
			// box, leaves the colour and markers as they were. A parsed value is converted to
			// double for the range lookup.
			if (decimal.TryParse(_inputControl.Text, out decimal inputVal))
			{
				double validationValue = (double)inputVal;
				QWLimitWrapper limit = _variable.Limits.FindLimitRangeForValue(validationValue);
				_inputControl.BackColor = limit.Color;

				// All seven markers are hidden first, so that only the marker of the current band
				// stays visible.
				_varInfoLimits.FindControl("pbUSL").Visible = false;
				_varInfoLimits.FindControl("pbUCL").Visible = false;
				_varInfoLimits.FindControl("pbUWL").Visible = false;
				_varInfoLimits.FindControl("pbTGT").Visible = false;
				_varInfoLimits.FindControl("pbLWL").Visible = false;
				_varInfoLimits.FindControl("pbLCL").Visible = false;
				_varInfoLimits.FindControl("pbLSL").Visible = false;

				// The marker name is 'pb' plus the band's Name, e.g. 'pbUCL' for a band named UCL,
				// matching the names hidden above.
				_varInfoLimits.FindControl("pb" + limit.Name).Visible = true;
			}
		}
	}
}
