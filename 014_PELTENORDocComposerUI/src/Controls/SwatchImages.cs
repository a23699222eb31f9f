using System.Drawing;

namespace PELTENOR.DocComposer.UI.Controls
{
    /// <summary>
    /// Small colour swatches for toolbar buttons.
    /// </summary>
    internal static class SwatchImages
    {
        /// <summary>
        /// A bitmap of the given size filled with the colour inside a one-pixel grey border. The
        /// caller owns and disposes it.
        /// </summary>
        public static Image Create(Color color, Size size)
        {
            var bitmap = new Bitmap(size.Width, size.Height);
            using (var g = Graphics.FromImage(bitmap))
            using (var brush = new SolidBrush(color))
            {
                g.FillRectangle(brush, 0, 0, size.Width, size.Height);
                g.DrawRectangle(Pens.Gray, 0, 0, size.Width - 1, size.Height - 1);
            }
            return bitmap;
        }
    }
}
