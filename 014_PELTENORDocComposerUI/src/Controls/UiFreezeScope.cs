using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI.Controls
{
    /// <summary>
    /// Freezes redrawing/layout for a control tree while large updates are applied, reducing flicker.
    /// 
    /// Usage:
    ///   using (new UiFreezeScope(myPanel))
    ///   {
    ///       myPanel.Controls.Clear();
    ///       // add/remove many controls...
    ///   } // redraw + refresh happens here
    /// </summary>
    public sealed class UiFreezeScope : IDisposable
    {
        /// <summary>
        /// wParam 0 turns redraw off and 1 turns it back on. Message-based, so it only affects
        /// controls whose handle already exists.
        /// </summary>
        private const int WM_SETREDRAW = 0x000B;

        [DllImport("user32.dll")]
        private static extern IntPtr SendMessage(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam);

        /// <summary>
        /// Filled parent-first, so every ancestor sits before its descendants. Controls added while
        /// the scope is open are not in the list and are never frozen.
        /// </summary>
        private readonly List<Control> _controls = new List<Control>();

        /// <summary>
        /// Creates an ephemeral scope that disables redraw and layout for <paramref name="root"/>
        /// and (optionally) its descendants. On dispose, everything is refreshed once.
        /// </summary>
        public UiFreezeScope(Control root, bool includeChildren = true)
        {
            if (root == null) throw new ArgumentNullException(nameof(root));

            Collect(root, includeChildren);

            foreach (var c in _controls)
            {
                // Errors are swallowed per control so that one failing control does not leave the
                // rest unfrozen.
                try
                {
                    // Batch layout changes (logical—doesn't draw)
                    c.SuspendLayout();

                    // Actually stops GDI painting for native handles
                    if (c.IsHandleCreated)
                        SendMessage(c.Handle, WM_SETREDRAW, IntPtr.Zero, IntPtr.Zero);
                }
                catch
                {
                    // ignore
                }
            }
        }

        /// <summary>
        /// Pre-order walk: each control is added before its children.
        /// </summary>
        private void Collect(Control parent, bool recurse)
        {
            _controls.Add(parent);
            if (!recurse) return;

            foreach (Control child in parent.Controls)
                Collect(child, recurse: true);
        }

        /// <summary>
        /// Controls without a handle were never sent WM_SETREDRAW. They only get ResumeLayout here.
        /// </summary>
        public void Dispose()
        {
            // Iterate in reverse so that children are resumed before their parents.
            for (int i = _controls.Count - 1; i >= 0; i--)
            {
                var c = _controls[i];
                try
                {
                    if (c.IsHandleCreated)
                    {
                        SendMessage(c.Handle, WM_SETREDRAW, new IntPtr(1), IntPtr.Zero);
                        // Invalidating with children and then calling Update repaints immediately,
                        // since nothing was drawn while redraw was off.
                        c.Invalidate(true);
                        c.Update();
                    }
                    c.ResumeLayout(true);
                }
                catch
                {
                    // Same note as above
                }
            }
        }
    }
}
