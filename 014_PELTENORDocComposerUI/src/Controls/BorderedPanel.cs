/*
 * Draws its own rectangular border on a Panel. The constructor turns off the base border, and the
 * shadowing BorderStyle property selects what OnPaint adds after the base painting. Each setter
 * invalidates the panel, so the next paint shows the change. FixedSingle strokes a rectangle in
 * BorderColor at BorderThickness.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI.Controls
{
    public class BorderedPanel : Panel
    {
        /// <summary>
        /// Starts at the enum default, None, so a new panel shows no border until BorderStyle is
        /// set.
        /// </summary>
        private BorderStyle _borderStyle;
        private Color _borderColor = Color.Black;
        private int _borderThickness = 1;

        public BorderedPanel()
        {
            // We'll handle painting the borders ourselves:
            base.BorderStyle = BorderStyle.None;
        }

        /// <summary>
        /// We shadow the default BorderStyle so that we can do our own painting.
        /// </summary>
        [Category("Appearance")]
        [Description("Specifies the border style for the control.")]
        [Browsable(true)]
        public new BorderStyle BorderStyle
        {
            get => _borderStyle;
            set
            {
                _borderStyle = value;
                Invalidate();
            }
        }

        /// <summary>
        /// The color of the border.
        /// </summary>
        [Category("Appearance")]
        [Description("The color of the border.")]
        public Color BorderColor
        {
            get => _borderColor;
            set
            {
                _borderColor = value;
                Invalidate();
            }
        }

        /// <summary>
        /// The thickness of the border.
        /// </summary>
        [Category("Appearance")]
        [Description("The thickness of the border.")]
        public int BorderThickness
        {
            get => _borderThickness;
            set
            {
                // Values below 1 are raised to 1, so 0 or -5 both give a 1-pixel border and the
                // pen width is never zero or negative.
                _borderThickness = Math.Max(1, value);
                Invalidate();
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            // Calling the base first raises Paint, so the border is drawn over anything the Paint
            // handlers draw.
            base.OnPaint(e);

            switch (BorderStyle)
            {
                case BorderStyle.None:
                    // No borders
                    break;

                case BorderStyle.FixedSingle:
                    OnPaintSingleBorder(e);
                    break;

                case BorderStyle.Fixed3D:
                    OnPaint3DBorder(e);
                    break;
            }
        }

        private void OnPaint3DBorder(PaintEventArgs e)
        {
        }

        private void OnPaintSingleBorder(PaintEventArgs e)
        {
            var g = e.Graphics;
            // A pen stroke is centred on the rectangle edge, so the rectangle is inset by half the
            // thickness. For example, thickness 4 on a 100x50 panel gives (2,2,96,46), and the
            // stroke's outer edges meet the control's edges.
            var border = new Rectangle(
                _borderThickness / 2,
                _borderThickness / 2,
                this.Width - _borderThickness,
                this.Height - _borderThickness
            );
            using (var pen = new Pen(BorderColor, _borderThickness))
                g.DrawRectangle(pen, border);
        }
    }
}
