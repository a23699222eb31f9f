// Stands in for Syncfusion.Windows.Forms.PdfViewer.PdfDocumentView (+ Syncfusion.Windows.PdfViewer's printer
// settings). It renders no PDF: the panel names the loaded file and its page count (counted from the file's page
// objects, where they are not compressed), and Print reports that printing is not available here.
using System.Drawing;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Syncfusion.Windows.PdfViewer;

namespace Syncfusion.Windows.Forms.PdfViewer
{
    public class PdfDocumentView : Panel
    {
        readonly Label _info = new Label { Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleCenter };

        public PdfDocumentView() => Controls.Add(_info);

        /// <summary>
        /// Every setting from here to ZoomMode is only stored. None of them changes what the panel
        /// shows or how it scrolls, unlike the real viewer.
        /// </summary>
        public string ReferencePath { get; set; }
        public PdfViewerCursorMode CursorMode { get; set; }
        public bool EnableContextMenu { get; set; }
        public int HorizontalScrollOffset { get; set; }
        public int VerticalScrollOffset { get; set; }
        public bool IsTextSearchEnabled { get; set; }
        public bool IsTextSelectionEnabled { get; set; }
        public MessageBoxSettings MessageBoxSettings { get; set; }
        public int MinimumZoomPercentage { get; set; }
        public int PageBorderThickness { get; set; }
        public PdfViewerPrinterSettings PrinterSettings { get; set; }
        public int ScrollDisplacementValue { get; set; }
        public bool ShowHorizontalScrollBar { get; set; }
        public bool ShowVerticalScrollBar { get; set; }
        public int SpaceBetweenPages { get; set; }
        public TextSearchSettings TextSearchSettings { get; set; }
        public string ThemeName { get; set; }
        public VisualStyle VisualStyle { get; set; }
        public ZoomMode ZoomMode { get; set; }

        public void Load(string path)
        {
            var content = Encoding.GetEncoding("ISO-8859-1").GetString(File.ReadAllBytes(path));
            var pages = Regex.Matches(content, @"/Type\s*/Page(?![A-Za-z])").Count;
            _info.Text = Path.GetFileName(path) + (pages > 0 ? $" ({pages} page{(pages == 1 ? "" : "s")})" : "")
                + Environment.NewLine + "This PDF viewer does not render pages here.";
        }

        /// <summary>
        /// The printer name is ignored, and the message box appears whatever MessageBoxSettings
        /// holds.
        /// </summary>
        public void Print(string printerName)
        {
            MessageBox.Show(FindForm(), "Printing is not available here.", "Print", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }
    }

    public class MessageBoxSettings
    {
        public bool EnableNotification { get; set; }
    }

    public class TextSearchSettings
    {
        public Color CurrentInstanceColor { get; set; }
        public bool HighlightAllInstance { get; set; }
        public Color OtherInstanceColor { get; set; }
    }

    public enum PdfViewerCursorMode { SelectTool }

    public enum VisualStyle { Default }

    public enum ZoomMode { Default }
}

namespace Syncfusion.Windows.PdfViewer
{
    public class PdfViewerPrinterSettings
    {
        public int Copies { get; set; }
        public PdfViewerPrintOrientation PageOrientation { get; set; }
        public PdfViewerPrintSize PageSize { get; set; }
        public PointF PrintLocation { get; set; }
        public bool ShowPrintStatusDialog { get; set; }
    }

    public enum PdfViewerPrintOrientation { Auto }

    public enum PdfViewerPrintSize { ActualSize }
}
