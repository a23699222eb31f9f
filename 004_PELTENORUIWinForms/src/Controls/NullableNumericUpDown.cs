/*
 * A NumericUpDown that can also hold no value. The _isNull flag follows whether the text is blank
 * and decides what NullableValue reports and what the box draws. Clearing the text or pressing
 * Delete makes the value null. The spin buttons or a non-null NullableValue bring a number back.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Globalization;

namespace PELTENOR.UI.WinForms.Controls;

[DesignerCategory("Code")]
public class NullableNumericUpDown : NumericUpDown
{
    private bool _isNull;

    [Browsable(false)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public decimal? NullableValue
    {
        get => _isNull ? null : Value;
        set
        {
            if (value != null)
            {
                // Clamps into range before assigning, since an out-of-range Value throws. For
                // example, 150 with Minimum 0 and Maximum 100 becomes 100.
                var v = Math.Min(Maximum, Math.Max(Minimum, (decimal)value));
                _isNull = false;
                // Writing non-blank Text also makes OnTextChanged keep _isNull false.
                Text = GetNumberText(v);
                Value = v;
            }
            else
            {
                _isNull = true;
                UpdateEditText();
            }
        }
    }

    [Browsable(false)]
    public bool IsNull => _isNull;

    protected override void UpdateEditText()
    {
        if (_isNull)
        {
            Text = string.Empty;
            return;
        }

        base.UpdateEditText();
    }

    private string GetNumberText(decimal num)
    {
        if (Hexadecimal)
        {
            return ((long)num).ToString("X", CultureInfo.InvariantCulture);
        }

        // With DecimalPlaces 2 and ThousandsSeparator on, the format is "N2", e.g. 1234.5 shows
        // with group separators and two decimals. In hex mode the value is first truncated to a
        // whole number.
        return num.ToString((ThousandsSeparator ? "N" : "F") + DecimalPlaces,
            CultureInfo.CurrentCulture);
    }

    protected override void OnTextChanged(EventArgs e)
    {
        if (string.IsNullOrWhiteSpace(Text))
        {
            _isNull = true;
        }
        else
        {
            _isNull = false;
        }

        base.OnTextChanged(e);
    }

    protected override void OnKeyDown(KeyEventArgs e)
    {
        if (e.KeyCode == Keys.Delete)
        {
            // Set the value to null, when the user presses the delete key
            NullableValue = null;
            e.Handled = true;
            // Suppressing the key stops the base edit box from also deleting a character.
            e.SuppressKeyPress = true;
        }
        else
            base.OnKeyDown(e);
    }

    public override void UpButton()
    {
        if (_isNull)
        {
            _isNull = false;
            // From null, both spin buttons jump to Minimum instead of stepping. UpdateEditText is
            // called directly because assigning a Value equal to the current one does not refresh
            // the blank text.
            Value = Minimum;
            UpdateEditText();
        }
        else
            base.UpButton();
    }

    public override void DownButton()
    {
        if (_isNull)
        {
            _isNull = false;
            Value = Minimum;
            UpdateEditText();
        }
        else
            base.DownButton();
    }
}
