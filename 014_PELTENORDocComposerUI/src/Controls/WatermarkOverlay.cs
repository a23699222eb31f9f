/*
 * Shows watermark text in a gray Label placed over a TextBox in the same parent. The label is
 * visible only while the box is empty, enabled and visible. Attach builds the overlay and
 * subscribes to the box's events. Parent changes move the label, size and location changes
 * reposition it, and text, focus, enabled and visible changes recheck whether it shows. Disposing
 * the box disposes the overlay, which unhooks its handlers and removes and disposes the label.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI.Controls
{
    // Label placed on top of a TextBox to show watermark text where EM_SETCUEBANNER cannot be used.
    internal sealed class WatermarkOverlay : IDisposable
    {
        private readonly TextBox _tb;
        private readonly Label _overlay;
        private readonly int _padLeft;
        private bool _disposed;

        /// <summary>
        /// The caller need not keep the result, because the box's event subscriptions reference the
        /// instance until the box is disposed.
        /// </summary>
        public static WatermarkOverlay Attach(TextBox tb, string text, int padLeft = 3)
        {
            return new WatermarkOverlay(tb, text, padLeft);
        }

        private WatermarkOverlay(TextBox tb, string text, int padLeft)
        {
            _tb = tb ?? throw new ArgumentNullException(nameof(tb));
            _padLeft = padLeft;

            // The label starts hidden, and the Update call at the end of the constructor sets its
            // visibility once every handler is attached.
            _overlay = new Label
            {
                Name = (_tb.Name ?? "textBox") + "_WatermarkOverlay",
                AutoSize = false,
                Text = text ?? string.Empty,
                TextAlign = ContentAlignment.MiddleLeft,
                BackColor = _tb.BackColor,      // keep innocous
                ForeColor = SystemColors.GrayText,
                Cursor = Cursors.IBeam,           // match TextBox
                Visible = false,
            };

            // If the box has no parent yet, the label is added later by OnParentChanged.
            if (_tb.Parent != null)
                AddOverlayToParent();

            _tb.ParentChanged += OnParentChanged;
            _tb.TextChanged += OnStateChanged;
            _tb.GotFocus += OnStateChanged;
            _tb.LostFocus += OnStateChanged;
            _tb.EnabledChanged += OnStateChanged;
            _tb.VisibleChanged += OnStateChanged;
            _tb.SizeChanged += OnLayoutChanged;
            _tb.LocationChanged += OnLayoutChanged;
            _tb.Disposed += OnTextBoxDisposed;

            _overlay.Click += OnOverlayClick;

            Update();
        }

        private void AddOverlayToParent()
        {
            // Removing the label from any earlier parent keeps it in one container, and
            // BringToFront places it above the box.
            _overlay.Parent?.Controls.Remove(_overlay);
            _tb.Parent.Controls.Add(_overlay);
            _overlay.BringToFront();
            PositionOverlay();
        }

        private void PositionOverlay()
        {
            // Mimic TextBox client area-ish.
            _overlay.SetBounds(
                _tb.Left + _padLeft,
                _tb.Top + 1,
                Math.Max(0, _tb.Width - (_padLeft + 2)),
                Math.Max(0, _tb.Height - 2)
            );
        }

        private void Update()
        {
            if (_disposed || _overlay.IsDisposed) return;
            // Focus is not part of the test, so GotFocus and LostFocus only trigger a recheck.
            bool show = string.IsNullOrEmpty(_tb.Text) && _tb.Enabled && _tb.Visible;
            _overlay.Visible = show;
            if (show) PositionOverlay();
        }

        // --- Event Handlers ---
        private void OnParentChanged(object sender, EventArgs e)
        {
            if (_disposed) return;
            if (_tb.Parent != null)
            {
                AddOverlayToParent();
                Update();
            }
            else
            {
                // With no parent, the label is detached but kept, ready for when the box gets a
                // new parent.
                _overlay.Parent?.Controls.Remove(_overlay);
            }
        }

        private void OnLayoutChanged(object sender, EventArgs e)
        {
            if (_disposed || _overlay.IsDisposed) return;
            PositionOverlay();
        }

        private void OnStateChanged(object sender, EventArgs e) => Update();

        private void OnOverlayClick(object sender, EventArgs e)
        {
            if (!_tb.IsDisposed) _tb.Focus();
        }

        private void OnTextBoxDisposed(object sender, EventArgs e)
        {
            Dispose();
        }

        public void Dispose()
        {
            // The flag makes repeated calls, from the box's Disposed event and from callers, do
            // the work only once.
            if (_disposed) return;
            _disposed = true;

            _tb.ParentChanged -= OnParentChanged;
            _tb.TextChanged -= OnStateChanged;
            _tb.GotFocus -= OnStateChanged;
            _tb.LostFocus -= OnStateChanged;
            _tb.EnabledChanged -= OnStateChanged;
            _tb.VisibleChanged -= OnStateChanged;
            _tb.SizeChanged -= OnLayoutChanged;
            _tb.LocationChanged -= OnLayoutChanged;
            _tb.Disposed -= OnTextBoxDisposed;
            _overlay.Click -= OnOverlayClick;

            _overlay.Parent?.Controls.Remove(_overlay);
            if (!_overlay.IsDisposed)
                _overlay.Dispose();
        }
    }
}
