// Stands in for Syncfusion.Windows.Forms.Tools.SplitContainerAdv (+ Tools.Enums) on a plain SplitContainer. Each
// side holds a panel that carries the controls; the expand lines, theme and brushes are kept but not drawn.
using System.Drawing;
using System.Windows.Forms;
using Syncfusion.Drawing;

namespace Syncfusion.Windows.Forms.Tools
{
    public class SplitContainerAdv : SplitContainer, System.ComponentModel.ISupportInitialize
    {
        public SplitContainerAdv()
        {
            // Panel1 and Panel2 are inner panels docked inside the SplitContainer's own sides.
            // Code that holds this control as a plain SplitContainer reaches the outer panels, not
            // these, whereas in the library each PanelN is the side itself.
            base.Panel1.Controls.Add(Panel1);
            base.Panel2.Controls.Add(Panel2);
        }

        public new SplitterPanelAdv Panel1 { get; } = new SplitterPanelAdv();
        public new SplitterPanelAdv Panel2 { get; } = new SplitterPanelAdv();

        public new Enums.FixedPanel FixedPanel
        {
            get => (Enums.FixedPanel)base.FixedPanel;
            set => base.FixedPanel = (FixedPanel)value;
        }

        public Enums.Style Style { get; set; }
        public string ThemeName { get; set; }
        public Color ExpandLine { get; set; }
        public Color HotExpandLine { get; set; }
        public int BeforeTouchSize { get; set; }
        public bool CanOverrideStyle { get; set; }

        void System.ComponentModel.ISupportInitialize.BeginInit() { }
        void System.ComponentModel.ISupportInitialize.EndInit() { }
    }

    public class SplitterPanelAdv : Panel
    {
        public SplitterPanelAdv() => Dock = DockStyle.Fill;

        public BrushInfo BackgroundColor { get; set; }
    }
}

namespace Syncfusion.Windows.Forms.Tools.Enums
{
    public enum FixedPanel { None, Panel1, Panel2 }

    public enum Style { Office2016Black }
}
