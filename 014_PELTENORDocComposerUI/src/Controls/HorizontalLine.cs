/*
 * Draws one horizontal line across the full width of the control. The control's height is kept
 * equal to the line thickness, so the stroke fills the control vertically.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI.Controls
{
    public class HorizontalLine : Control
    {
        [Category("Appearance")]
        [Description("Thickness of the line.")]
        [DefaultValue(2)]
        public int LineThickness
        {
            get => _lineThickness;
            set
            {
                // Zero or negative values are ignored, which leaves the previous thickness and
                // height in place.
                if (value > 0)
                {
                    _lineThickness = value;
                    Height = _lineThickness;
                    Invalidate();
                }
            }
        }

        [Category("Appearance")]
        [Description("Color of the line.")]
        [DefaultValue(typeof(Color), "Black")]
        public Color LineColor
        {
            get => _lineColor;
            set
            {
                _lineColor = value;
                Invalidate();
            }
        }

        private Color _lineColor { get; set; } = Color.Black;
        private int _lineThickness = 2;

        public HorizontalLine()
        {
            Height = _lineThickness;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            // The pen width comes from Height, not LineThickness, so setting Height directly also
            // changes the drawn thickness. The line runs along the vertical middle.
            using (var pen = new Pen(LineColor, Height))
            {
                e.Graphics.DrawLine(pen, 0, Height / 2, Width, Height / 2);
            }
        }
    }
}
