// Stands in for Syncfusion.Windows.Forms.Tools.TreeViewAdv / TreeNodeAdv (+ their style and selection types) on a
// plain TreeView, and for Syncfusion.Drawing.BrushInfo. BeforeSelect can cancel a selection, AfterSelect follows it;
// the colours and brushes are kept but not drawn.
using System.Drawing;
using System.Windows.Forms;
using Syncfusion.Drawing;

namespace Syncfusion.Windows.Forms.Tools
{
    public delegate void TreeNodeAdvBeforeSelectEventHandler(object sender, TreeViewAdvCancelableSelectionEventArgs args);

    public class TreeViewAdv : TreeView, System.ComponentModel.ISupportInitialize
    {
        public new event TreeNodeAdvBeforeSelectEventHandler BeforeSelect;
        public new event EventHandler AfterSelect;

        public List<StyleNamePair> BaseStylePairs { get; } = new List<StyleNamePair>();
        public BrushInfo BackgroundColor { get; set; }
        public BrushInfo SelectedNodeBackground { get; set; }
        public BrushInfo InactiveSelectedNodeBackground { get; set; }
        public Color SelectedNodeForeColor { get; set; }
        public Color InactiveSelectedNodeForeColor { get; set; }
        public Color MetroColor { get; set; }
        public bool ShowFocusRect { get; set; }
        public TreeViewAdvThemeStyle ThemeStyle { get; } = new TreeViewAdvThemeStyle();
        public TreeViewTipControl ToolTipControl { get; } = new TreeViewTipControl();
        public TreeViewTipControl HelpTextControl { get; } = new TreeViewTipControl();

        protected override void OnBeforeSelect(TreeViewCancelEventArgs e)
        {
            base.OnBeforeSelect(e);
            // SelectedNodes always holds just the node being selected, whereas the library's tree
            // can select several nodes at once. A node that is not a TreeNodeAdv shows up here as
            // null.
            var args = new TreeViewAdvCancelableSelectionEventArgs(new List<TreeNodeAdv> { e.Node as TreeNodeAdv });
            BeforeSelect?.Invoke(this, args);
            e.Cancel = args.Cancel;
        }

        protected override void OnAfterSelect(TreeViewEventArgs e)
        {
            base.OnAfterSelect(e);
            AfterSelect?.Invoke(this, e);
        }

        void System.ComponentModel.ISupportInitialize.BeginInit() { }
        void System.ComponentModel.ISupportInitialize.EndInit() { }
    }

    public class TreeViewAdvCancelableSelectionEventArgs : System.ComponentModel.CancelEventArgs
    {
        public TreeViewAdvCancelableSelectionEventArgs(List<TreeNodeAdv> selectedNodes) => SelectedNodes = selectedNodes;

        public List<TreeNodeAdv> SelectedNodes { get; }
    }

    public class TreeNodeAdv : TreeNode
    {
        public bool Expanded
        {
            get => IsExpanded;
            set { if (value) Expand(); else Collapse(); }
        }

        public TreeNodeAdvStyleInfo ChildStyle { get; } = new TreeNodeAdvStyleInfo();
        public bool EnsureDefaultOptionedChild { get; set; }
        public bool MultiLine { get; set; }
        public bool Optioned { get; set; }
        public bool ShowLine { get; set; }
    }

    public class TreeNodeAdvStyleInfo
    {
        public int CheckBoxTickThickness { get; set; }
        public Color CheckColor { get; set; }
        public bool EnsureDefaultOptionedChild { get; set; }
        public Color IntermediateCheckColor { get; set; }
        public Color OptionButtonColor { get; set; }
        public Color SelectedOptionButtonColor { get; set; }
        /// <summary>
        /// ShowCheckBox and ShowOptionButton only store a value: the plain TreeView draws no check
        /// box or option button for them, unlike the library's tree.
        /// </summary>
        public bool ShowCheckBox { get; set; }
        public bool ShowOptionButton { get; set; }
        public Color TextColor { get; set; }
    }

    public class StyleNamePair
    {
        public StyleNamePair(string name, TreeNodeAdvStyleInfo style)
        {
            Name = name;
            Style = style;
        }

        public string Name { get; }
        public TreeNodeAdvStyleInfo Style { get; }
    }

    public class TreeViewAdvThemeStyle
    {
        public TreeNodeAdvStyleInfo TreeNodeAdvStyle { get; } = new TreeNodeAdvStyleInfo();
    }

    // The tree's tooltip and help-text boxes: laid out by the designer, never shown here.
    public class TreeViewTipControl : Label
    {
        public string BaseThemeName { get; set; }
    }
}

namespace Syncfusion.Drawing
{
    public enum GradientStyle { Vertical }

    public class BrushInfo
    {
        public BrushInfo(Color color) => Colors = new[] { color };

        public BrushInfo(GradientStyle style, Color color1, Color color2)
        {
            GradientStyle = style;
            Colors = new[] { color1, color2 };
        }

        public GradientStyle? GradientStyle { get; }
        public Color[] Colors { get; }
    }
}
