/*
 * Makes the auto-sizing text box read-only. It hides the native caret again after each focus gain,
 * mouse press and key press, since each of these can show it.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI.Controls
{
    /// <summary>
    /// A read-only <see cref="AutoSizingTextBox"/> that hides the caret.
    /// </summary>
    public class ReadOnlyTextBoxWithoutCaret : AutoSizingTextBox
    {
        [DllImport("user32.dll")]
        static extern bool HideCaret(IntPtr hWnd);

        public ReadOnlyTextBoxWithoutCaret()
        {
            this.ReadOnly = true;
        }

        /// <summary>
        /// HideCaret runs after the base handler, so it acts once the default handling of the event
        /// has finished.
        /// </summary>
        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            HideCaret(this.Handle);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            HideCaret(this.Handle);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            HideCaret(this.Handle);
        }
    }
}
