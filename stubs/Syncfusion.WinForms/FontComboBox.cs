// Stands in for Syncfusion.Windows.Forms.Tools.FontComboBox (a ComboBox listing the installed font families) and
// MiniToolBar (a drop-down bar of tool strip items shown over a control), on plain WinForms. The scroll bar colours
// are kept but not drawn.
using System.Drawing;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Tools
{
    public class FontComboBox : ComboBox
    {
        /// <summary>
        /// Only stored: Fill lists the family names as plain text, and no symbol-font preview is
        /// drawn, unlike the real control.
        /// </summary>
        public bool ShowSymbolFontPreview { get; set; }
        public FontComboBoxThemeStyle ThemeStyle { get; } = new FontComboBoxThemeStyle();

        public void Fill()
        {
            Items.Clear();
            Items.AddRange(FontFamily.Families.Select(f => (object)f.Name).ToArray());
        }
    }

    public class FontComboBoxThemeStyle
    {
        public ScrollBarStyleInfo ScrollBarStyle { get; } = new ScrollBarStyleInfo();
    }

    public class ScrollBarStyleInfo
    {
        public Color ArrowButtonBackColor { get; set; }
        public Color ArrowButtonBorderColor { get; set; }
        public Color ArrowButtonDisabledBackColor { get; set; }
        public Color ArrowButtonDisabledBorderColor { get; set; }
        public Color ArrowButtonHoverBackColor { get; set; }
        public Color ArrowButtonHoverBorderColor { get; set; }
        public Color ArrowButtonPressedBackColor { get; set; }
        public Color ArrowButtonPressedBorderColor { get; set; }
        public Color ScrollBarBackColor { get; set; }
        public Color ThumbBorderColor { get; set; }
        public Color ThumbColor { get; set; }
        public Color ThumbDisabledBorderColor { get; set; }
        public Color ThumbDisabledColor { get; set; }
        public Color ThumbHoverBorderColor { get; set; }
        public Color ThumbHoverColor { get; set; }
        public Color ThumbPressedBorderColor { get; set; }
        public Color ThumbPressedColor { get; set; }
    }

    public class MiniToolBar : ToolStripDropDown
    {
        public Control AssociatedControl { get; set; }
    }
}
