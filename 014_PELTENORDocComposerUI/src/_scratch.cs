namespace PELTENOR.DocComposer.UI {
public class TextDocumentElement : BaseDocumentElement { public Controls.ReadOnlyTextBoxWithoutCaret TextElement; }
public class TableElementProperties : System.Windows.Forms.UserControl { public TableDocumentElement Element {get;set;} public bool KeepFocus; public bool CompactMode {get;set;} public void SetFocus(){} }
}
namespace PELTENOR.DocComposer.UI.Controls { public class SegmentItem { public object Tag; public string Text; } public class SegmentedControl : System.Windows.Forms.Control { public int CornerRadius {get;set;} public System.Drawing.Color HoverBackColor {get;set;} public System.Collections.Generic.List<SegmentItem> Items {get;} = new(); public int SelectedIndex {get;set;} public event System.EventHandler SelectedIndexChanged; } }
