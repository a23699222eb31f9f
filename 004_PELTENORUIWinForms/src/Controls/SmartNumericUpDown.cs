/*
 * A numeric up-down that changes how editing and stepping behave. Pressing Enter moves focus to
 * the next control and sets a flag, and the following lost-focus handling then clicks the form's
 * accept button. The arrow buttons step by 1 or by the smallest decimal unit, depending on whether
 * the caret sits after the decimal separator; the caret section is saved before the step and
 * restored after it. A typed value outside Minimum–Maximum raises a cancellable event. If that
 * event is cancelled, the text is put back and focus stays in the control.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;

namespace PELTENOR.UI.WinForms.Controls;

[DesignerCategory("Code")]
public class SmartNumericUpDown : NullableNumericUpDown
{
    private TextBox? _textBox;
    /// <summary>
    /// Set by SaveCaretSection before a step and read later by RestoreCaretSection's deferred
    /// callback.
    /// </summary>
    private bool _caretInDecimal;
    /// <summary>
    /// Set only by Enter in ProcessDialogKey and cleared on every path through OnLostFocus, so a
    /// later focus loss cannot click the accept button.
    /// </summary>
    private bool _acceptAfterLostFocus;

    public SmartNumericUpDown()
    {
        Increment = 1;
    }

    protected override bool ProcessDialogKey(Keys keyData)
    {
        // Return is consumed even when there is no form; every other key goes to the base
        // handling.
        if ((keyData & Keys.KeyCode) != Keys.Return)
            return base.ProcessDialogKey(keyData);

        var form = FindForm();
        if (form == null)
            return true;

        _acceptAfterLostFocus = true;
        form.SelectNextControl(this, true, true, true, true);
        return true;
    }

    protected override void OnHandleCreated(EventArgs e)
    {
        base.OnHandleCreated(e);

        if (LicenseManager.UsageMode == LicenseUsageMode.Designtime)
            return;

        // Stays null at design time, so the caret and increment helpers and the select-all on
        // enter do nothing.
        _textBox = this.TextBox();
    }

    public override void UpButton()
    {
        SaveCaretSection();
        // Must run before the base step, because the step reads Increment.
        AdjustIncrement();
        base.UpButton();
        RestoreCaretSection();
    }

    public override void DownButton()
    {
        SaveCaretSection();
        AdjustIncrement();
        base.DownButton();
        RestoreCaretSection();
    }

    protected override void OnEnter(EventArgs e)
    {
        base.OnEnter(e);
        if (_textBox is null)
            return;

        // Deferred so the select-all runs after the current enter processing has finished.
        BeginInvoke(new MethodInvoker(() =>
        {
            _textBox.SelectAll();
        }));
    }

    private bool IsCancellingEditor()
    {
        return FindForm()?.DialogResult == DialogResult.Cancel;
    }

    protected override void OnLostFocus(EventArgs e)
    {
        if (IsCancellingEditor())
        {
            _acceptAfterLostFocus = false;
            base.OnLostFocus(e);
            return;
        }

        // When focus leaves the form, UserEdit is hidden from the base handler and then restored,
        // so the typed text is not processed on this exit.
        if (FindForm()?.ContainsFocus == false)
        {
            _acceptAfterLostFocus = false;
            var saveIsUserEdit = UserEdit;
            UserEdit = false;
            base.OnLostFocus(e);
            UserEdit = saveIsUserEdit;
            return;
        }

        // On a cancelled out-of-range value the base handler is skipped, so the typed text is not
        // committed.
        if (!ValidateCurrentValue())
        {
            _acceptAfterLostFocus = false;
            return;
        }

        base.OnLostFocus(e);

        if (_acceptAfterLostFocus)
        {
            _acceptAfterLostFocus = false;
            var acceptButton = FindForm()?.AcceptButton;
            // The accept button is captured now and clicked after the focus change completes.
            BeginInvoke(new Action(() =>
            {
                acceptButton?.PerformClick();
            }));
        }
    }

    private bool ValidateCurrentValue()
    {
        // Passes when there is no user edit, when the text does not parse, or when the value is in
        // range. For example, with Minimum 0, Maximum 100 and text "150", the event is raised.
        if (!UserEdit || !decimal.TryParse(Text, out var value) || value >= Minimum && value <= Maximum)
            return true;

        var args = new NumericOutOfRangeEventArgs(value, Minimum, Maximum);
        OnValueOutOfRange(args);

        if (!args.Cancel)
            return true;

        var enteredText = Text;
        // Deferred: puts the entered text back and reselects it, but only while the form still
        // holds focus.
        BeginInvoke(new Action(() =>
        {
            if (_textBox is not null)
                _textBox.Text = enteredText;

            if (FindForm()?.ContainsFocus == true)
            {
                Focus();
                Select(0, enteredText.Length);
            }
        }));

        return false;
    }

    public event EventHandler<NumericOutOfRangeEventArgs>? ValueOutOfRange;

    protected virtual void OnValueOutOfRange(NumericOutOfRangeEventArgs e)
    {
        ValueOutOfRange?.Invoke(this, e);
    }

    private void SaveCaretSection()
    {
        if (_textBox is null)
            return;

        var text = _textBox.Text;
        var caretPos = _textBox.SelectionStart;
        var pos = text.IndexOf(NumberFormatInfo.CurrentInfo.NumberDecimalSeparator);

        // With text "12.34" and separator ".", pos is 2: a caret at 3 gives true, and a caret at 2
        // (before the separator) gives false.
        _caretInDecimal = pos >= 0 && caretPos > pos;
    }

    private void RestoreCaretSection()
    {
        if (_textBox is null)
            return;

        BeginInvoke(new MethodInvoker(() =>
        {
            var text = _textBox.Text;
            var pos = text.IndexOf(NumberFormatInfo.CurrentInfo.NumberDecimalSeparator);
            // The caret goes just after the separator, or to the start of the text.
            var caretPos = _caretInDecimal && pos >= 0 ? Math.Min(pos + 1, text.Length) : 0;
            _textBox.SelectionStart = caretPos;
        }));
    }

    private void AdjustIncrement()
    {
        if (_textBox is null)
            return;

        var text = _textBox.Text;
        var caretPos = _textBox.SelectionStart;
        var pos = text.IndexOf(NumberFormatInfo.CurrentInfo.NumberDecimalSeparator);
        if (pos == -1 || caretPos <= pos)
            Increment = 1;
        else
            Increment = (decimal)Math.Pow(10, -DecimalPlaces);
    }
}

public class NumericOutOfRangeEventArgs : CancelEventArgs
{
    public NumericOutOfRangeEventArgs(decimal enteredValue, decimal minimum, decimal maximum)
    {
        EnteredValue = enteredValue;
        Minimum = minimum;
        Maximum = maximum;
    }

    public decimal EnteredValue { get; }
    public decimal Minimum { get; }
    public decimal Maximum { get; }
}
