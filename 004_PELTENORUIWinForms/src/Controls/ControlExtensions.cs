/*
 * Extension helpers for WinForms text boxes, masked boxes, numeric spinners and control lookup.
 * The cue-banner helper posts a Win32 message to the text box. The masked-box helpers derive
 * emptiness and typed length from the control's MaskedTextProvider, and each builds on the one
 * before. The NumericUpDown helpers reach the inner TextBox that the spinner hosts as a child
 * control.
 */
namespace PELTENOR.UI.WinForms.Controls;

using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;

public static class ControlExtensions
{
    /// <summary>
    /// Win32 edit message that sets a text box's cue banner, the grey hint shown while the box is
    /// empty.
    /// </summary>
    private const int EM_SETCUEBANNER = 0x1501;

    [DllImport("user32.dll", CharSet = CharSet.Unicode)]
    private static extern IntPtr SendMessage(IntPtr hWnd, int msg, IntPtr wp, string lp);

    public static void SetWatermark(this TextBox textBox, string watermarkText)
    {
        if (textBox == null)
            return;

        if (!Application.RenderWithVisualStyles)
            return;

        // BeginInvoke queues the work on the UI thread's message loop, so the handle and
        // visibility are checked when it runs, not when this method is called.
        textBox.BeginInvoke(new Action(() =>
        {
            if (textBox.IsHandleCreated && textBox.Visible)
            {
                // A wParam of 1 keeps the hint visible even while the text box has focus.
                SendMessage(
                    textBox.Handle,
                    EM_SETCUEBANNER,
                    new IntPtr(1),
                    watermarkText);
            }
        }));
    }

    /// <summary>
    /// Invokes the given form acceptButton if exists.
    /// </summary>
    public static void CallAcceptButton(this Control control)
    {
        if (control == null)
        {
            return;
        }

        var form = control.FindForm();
        // Only an enabled, visible Button counts; any other IButtonControl set as the AcceptButton
        // is ignored.
        if (form != null && form.AcceptButton is Button btn && btn.Enabled && btn.Visible)
        {
            btn.PerformClick();
        }
    }

    public static bool HasUserInput(this MaskedTextBox inputMaskedText)
    {
        return inputMaskedText.MaskedTextProvider.AssignedEditPositionCount > 0;
    }

    public static int GetUserInputLengthWithLiterals(this MaskedTextBox inputMaskedText)
    {
        var maskedTextProvider = inputMaskedText.MaskedTextProvider;
        // Adds filled edit slots to literal slots: with mask "(000) 000-0000" and 3 digits typed,
        // Length 14 minus 10 edit positions gives 4 literals, so the result is 7.
        return maskedTextProvider.AssignedEditPositionCount + (maskedTextProvider.Length - maskedTextProvider.EditPositionCount);
    }

    // Select All inbuilt control TextBox inside NumericUpDown
    public static void SelectAll(this NumericUpDown numericUpDown)
    {
        if (numericUpDown.Controls.Count <= 0)
        {
            return;
        }

        var tb = numericUpDown.Controls.OfType<TextBox>().FirstOrDefault();
        tb?.SelectAll();
    }

    /// <summary>
    /// Returns the first TextBox among the spinner's child controls, or null when it has no
    /// children.
    /// </summary>
    public static TextBox TextBox(this NumericUpDown numericUpDown)
    {
        if (numericUpDown?.Controls?.Count <= 0)
        {
            return null!;
        }

        return numericUpDown!.Controls.OfType<TextBox>().FirstOrDefault();
    }

    public static void OnTextBoxTextChanged(this NumericUpDown numericUpDown, Action<TextBox> handler)
    {
        var textBox = numericUpDown.TextBox();
        if (textBox != null)
        {
            // The sender is the inner TextBox. If none was found, no handler is attached.
            textBox.TextChanged += (s, e) => handler((TextBox)s);
        }
    }

    public static Control? FindControl(this Control layoutPanel, string controlName)
    {
        // Searches all nested children by Name and returns the first match, or null if nothing
        // matches.
        var controllers = layoutPanel.Controls.Find(controlName, true);
        if (controllers.Length == 0)
        {
            return null;
        }

        return controllers[0];
    }

    public static bool IsMaskedTextBoxEmpty(this MaskedTextBox textBox)
    {
        return !(textBox.HasUserInput());
    }

    public static string GetMaskedTextBoxValue(this MaskedTextBox textBox)
    {
        // An untouched mask yields an empty string instead of whatever Text holds for the bare
        // mask.
        return textBox.IsMaskedTextBoxEmpty() ? string.Empty : textBox.Text;
    }
}
