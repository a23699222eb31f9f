/*
 * Static WinForms helpers that the data-entry input handlers rely on to find named child controls,
 * measure what a user has typed into masked or numeric boxes, and pass actions on to the owning
 * form or the shell. Most of them return early or return null when a control or file is missing
 * rather than throwing, and LaunchFile ignores any failure to start the file.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using PELTENOR.LegacyCOM.Interop;
using PELTENOR.LegacyCOM.Interop.QWRep60;

namespace PELTENOR.Tools.DataEntry;

public static class DataEntryExtensions
{
    private const int EM_SETCUEBANNER = 0x1501; // Constant for setting cue banner

    [DllImport("user32.dll", CharSet = CharSet.Unicode)]
    private static extern IntPtr SendMessage(IntPtr hWnd, int msg, IntPtr wp, string lp);

    public static void SetWatermark(this TextBox textBox, string watermarkText)
    {
        if (textBox == null)
            return;

        if (!Application.RenderWithVisualStyles)
            return;

        // The message is posted for later on the UI thread; if the box then has no handle or is
        // hidden, the cue banner is never set.
        textBox.BeginInvoke(new Action(() =>
        {
            if (textBox.IsHandleCreated && textBox.Visible)
            {
                // A wParam of 1 keeps the cue text visible even while the box has focus.
                SendMessage(textBox.Handle, EM_SETCUEBANNER, (IntPtr)1, watermarkText);
            }
        }));
    }

    public static void CallAcceptButton(this Control control)
    {
        if (control == null)
            return;

        Form? form = control.FindForm();
        if (form != null)
        {
            if (form.AcceptButton is Button acceptButton)
            {
                // A disabled or hidden accept button is not clicked, so nothing happens.
                if (acceptButton.Enabled && acceptButton.Visible)
                {
                    acceptButton.PerformClick();
                }
            }
        }
    }

    public static bool HasUserInput(this MaskedTextBox inputMaskedText)
    {
        return inputMaskedText.MaskedTextProvider.AssignedEditPositionCount > 0;
    }

    public static int GetUserInputLengthWithLiterals(this MaskedTextBox inputMaskedText)
    {
        MaskedTextProvider maskedTextProvider = inputMaskedText.MaskedTextProvider;
        int maskLength = maskedTextProvider.Length;
        int editableLength = maskedTextProvider.EditPositionCount;
        // Typed characters plus mask literals: for mask "00/00/0000" (10 positions, 8 editable)
        // with 3 digits typed, 3 + (10 - 8) = 5.
        return maskedTextProvider.AssignedEditPositionCount + (maskLength - editableLength);
    }

    public static void SelectAll(this NumericUpDown numericUpDown)
    {
        if (numericUpDown.Controls.Count > 0)
        {
            TextBox? textBox = numericUpDown.Controls.OfType<TextBox>().FirstOrDefault();
            textBox?.SelectAll();
        }
    }

    public static TextBox? TextBox(this NumericUpDown? numericUpDown)
    {
        // For a null control the lifted comparison is false, so the call falls through and still
        // returns null.
        if (numericUpDown?.Controls?.Count <= 0)
            return null;

        return numericUpDown?.Controls?.OfType<TextBox>().FirstOrDefault();
    }

    public static void OnTextBoxTextChanged(this NumericUpDown numericUpDown, Action<TextBox> handler)
    {
        TextBox? textBox = numericUpDown.TextBox();
        if (textBox != null)
        {
            // Each call adds another subscription, so calling this twice runs the handler twice
            // per change.
            textBox.TextChanged += (s, e) =>
            {
                handler((TextBox)s);
            };
        }
    }

    public static void LaunchFile(string filePath)
    {
        if (string.IsNullOrWhiteSpace(filePath))
            return;

        if (!File.Exists(filePath))
            return;

        try
        {
            // Shell execution opens the file with its associated application.
            Process.Start(new ProcessStartInfo
            {
                FileName = filePath,
                UseShellExecute = true,
            });
        }
        catch (Exception)
        {
        }
    }

    public static QWDataFieldFormats GetVariableFormatInfo(this QWDataFieldWrapper field)
    {
        // A new mapper is built on every call.
        return new QWMapper().MapFromQWDataFieldWrapper(field);
    }

    public static Control? FindControl(this Panel layoutPanel, string controlName)
    {
        // The search is recursive; with duplicate names, the first match found wins.
        Control[] matches = layoutPanel.Controls.Find(controlName, true);

        if (matches.Length == 0)
            return null;

        return matches[0];
    }
}
