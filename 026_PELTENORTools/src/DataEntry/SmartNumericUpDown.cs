using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Reflection;
using System.Globalization;

namespace PELTENOR.Tools.DataEntry
{
    /// <summary>
    /// Numeric up/down control that dynamically adjusts the increment (step)
    /// based on caret position.
    /// - Caret left of decimal separator → increment = 1
    /// - Caret right of decimal separator → increment = 1 / 10^DecimalPlaces
    ///
    /// Caret position is preserved when numeric control spins in terms of decimal or integer 
    /// sections. So if the user edits the text in one section and then uses the up/down control, 
    /// after the value changes, the caret position is preserved in the corresponding section.
    ///
    /// Selects all text when the control receives focus.
    /// </summary>
    [DesignerCategory("Code")]
    public class SmartNumericUpDown : NumericUpDown
    {
        private TextBox _textBox;
        private bool _caretInDecimal = false;

        public SmartNumericUpDown()
        {
            this.Increment = 1.0M;
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            if (LicenseManager.UsageMode == LicenseUsageMode.Designtime) return;

            // Stays null in the designer and before the handle exists, so every caret helper
            // returns early and the step remains 1.
            _textBox = (this as NumericUpDown).TextBox();
        }

        public override void UpButton()
        {
            // Captured before the spin because the spin reformats the text and moves the caret.
            SaveCaretSection();                
            AdjustIncrement();
            base.UpButton();

            // restore caret section after increment has occurred
            RestoreCaretSection();            
        }

        public override void DownButton()
        {
            SaveCaretSection();               
            AdjustIncrement();
            base.DownButton();

            // restore caret section after increment has occurred
            RestoreCaretSection();
        }

        // Select all text when gaining focus
        protected override void OnEnter(EventArgs e)
        {
            base.OnEnter(e);
            if (_textBox != null)
            {
                // Deferred so the selection is applied after focus handling, which would otherwise
                // clear it.
                this.BeginInvoke(new MethodInvoker(() =>
                {
                    _textBox.SelectAll();
                }));
            }
        }

        // Save whether caret is in decimal section
        private void SaveCaretSection()
        {
            if (_textBox == null) return;

            string txt = _textBox.Text;
            int caret = _textBox.SelectionStart;
            int decIndex = txt.IndexOf(NumberFormatInfo.CurrentInfo.NumberDecimalSeparator);

            // The caret counts as decimal only when strictly right of the separator; at the
            // separator itself it stays in the integer part, matching AdjustIncrement.
            this._caretInDecimal = (decIndex >= 0 && caret > decIndex);           
        }

        // Restore caret based on section (decimal/integer)
        private void RestoreCaretSection()
        {
            if (_textBox == null) return;   

            // Deferred because the base spin reformats the text after this call returns, which
            // would reset a caret set now.
            this.BeginInvoke(new MethodInvoker(() =>
            {                
                string txt = _textBox.Text;
                int decIndex = txt.IndexOf(NumberFormatInfo.CurrentInfo.NumberDecimalSeparator);

                // Decimal caret goes just after the separator, otherwise to the start, so the next
                // spin keeps the same step even though the text length changed.
                int newCaret = (_caretInDecimal && decIndex >= 0) 
                    ? Math.Min(decIndex + 1, txt.Length) 
                    : 0;

                _textBox.SelectionStart = newCaret;
            }));              
        }

        // Adjust increment depending on caret position
        private void AdjustIncrement()
        {
            if (_textBox == null) return;

            string txt = _textBox.Text;
            int caret = _textBox.SelectionStart;
            int decIndex = txt.IndexOf(NumberFormatInfo.CurrentInfo.NumberDecimalSeparator);

            // Case 1: caret in integer part (left of decimal separator)
            if (decIndex == -1 || caret <= decIndex)
            {
                this.Increment = 1.0M;
            }
            else
            {
                // Case 2: caret in decimal part → 1 / 10^DecimalPlaces
                this.Increment = (decimal)Math.Pow(10, -this.DecimalPlaces);
            }
        }
    }
}
