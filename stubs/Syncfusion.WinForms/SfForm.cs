// Stands in for Syncfusion.WinForms.Controls.SfForm (a styled Form) and Syncfusion.Licensing's licence registration.
// The title bar and border styles are kept but not drawn: a plain Form shows the system's own frame.
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.VisualStyles;

namespace Syncfusion.WinForms.Controls
{
    public class SfForm : Form
    {
        public FormStyleInfo Style { get; } = new FormStyleInfo();
        public bool AllowRoundedCorners { get; set; }
        public Size IconSize { get; set; }
    }

    public class FormStyleInfo
    {
        public MdiChildStyleInfo MdiChild { get; } = new MdiChildStyleInfo();
        public TitleBarStyleInfo TitleBar { get; } = new TitleBarStyleInfo();
        public BorderStyleInfo Border { get; } = new BorderStyleInfo();
        public BorderStyleInfo InactiveBorder { get; } = new BorderStyleInfo();
    }

    public class MdiChildStyleInfo
    {
        public HorizontalAlignment IconHorizontalAlignment { get; set; }
        public VerticalAlignment IconVerticalAlignment { get; set; }
    }

    public class TitleBarStyleInfo
    {
        public Color BackColor { get; set; }
        public Color BottomBorderColor { get; set; }
    }

    public class BorderStyleInfo
    {
        public Color Color { get; set; }
        public int Width { get; set; }
    }
}

namespace Syncfusion.Licensing
{
    public static class SyncfusionLicenseProvider
    {
        // The library's own registration call: nothing to register here, so the call is accepted and does nothing.
        public static void RegisterLicense(string licenseKey) { }
    }
}
