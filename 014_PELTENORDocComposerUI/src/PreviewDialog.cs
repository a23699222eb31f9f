/*
 * Shows a composed document as a PDF inside a maximized dialog and lets the user print it, save it
 * as PDF, or export it to Word. The constructor builds the controls and points the viewer at a
 * Pdfium folder beside the executable or under its bin folder. On Load, the document is bound to
 * its application file and view, exported to a uniquely named temp PDF, and opened in the viewer.
 * That temp path is shared by Load, Save As and close. Save As copies the file, and FormClosed
 * deletes it.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;
using PELTENOR.Logging;
using PELTENOR.Shared;
using PELTENOR.UI.WinForms.Infrastructure;
using Syncfusion.WinForms.Controls;

namespace PELTENOR.DocComposer.UI
{
    public class PreviewDialog : SfForm
    {
        /// <summary>
        /// Created once in the static constructor and shared by every dialog instance.
        /// </summary>
        readonly static QWLogger _logger;
        /// <summary>
        /// Path of the temp PDF. It stays null until LoadDocument runs. Save As copies from it and
        /// FormClosed deletes it.
        /// </summary>
        string _filePath;
        QWDocument _document;

        private IContainer components;
        private Syncfusion.Windows.Forms.PdfViewer.PdfDocumentView Preview;
        private MenuStrip menuStrip1;
        private ToolStripMenuItem fileToolStripMenuItem;
        private ToolStripMenuItem saveAsToolStripMenuItem;
        private ToolStripMenuItem printToolStripMenuItem;
        private ToolStripSeparator toolStripMenuItem1;
        private ToolStripMenuItem closeToolStripMenuItem;

        static PreviewDialog()
        {
            _logger = new QWLogger(typeof(PreviewDialog));
            // Runs once per process, before the first dialog is constructed.
            ModuleInitializer.Initialize();
        }

        public PreviewDialog(QWDocument document)
        {
            // Checked first so that the later document.Name and export calls cannot fail on a null
            // document.
            if (document == null)
                throw new ArgumentNullException("document");

            _document = document;

            // Must run before SetupPdfEngineForViewer, because Preview is created here. It also
            // sets Text to "Document Preview", so the next line yields a title such as "Document
            // Preview [Invoice.docx]".
            InitializeComponent();
            ModuleInitializer.SetFormRuntimeStyle(this);

            SetupPdfEngineForViewer();
            Text += " [" + document.Name + "]";
        }

        void SetupPdfEngineForViewer()
        {
            // GetDirectoryName returns null for a root path, so the root itself is used instead.
            var execPath = Path.GetDirectoryName(Application.ExecutablePath) ?? Path.GetPathRoot(Application.ExecutablePath);

            _logger.LogDebug("[{name}], Looking for Pdfium at '{execPath}'", nameof(PreviewDialog), execPath);
            // For an executable in C:\App, this checks C:\App\Pdfium and then C:\App\bin\Pdfium.
            // If neither exists, ReferencePath becomes null.
            if (!Directory.Exists(Path.Combine(execPath, "Pdfium")))
            {
                execPath = Path.Combine(execPath, "bin");
                _logger.LogDebug("[{name}], Looking for Pdfium at '{execPath}'", nameof(PreviewDialog), execPath);
                if (!Directory.Exists(Path.Combine(execPath, "Pdfium")))
                {
                    execPath = null;
                }
            }

            // Logs True or False, not the path.
            _logger.LogDebug("[{name}], Pdfium found '{execPath}'", nameof(PreviewDialog), (!string.IsNullOrEmpty(execPath)).ToString());
            Preview.ReferencePath = execPath;
        }

        void LoadDocument()
        {
            try
            {
                // A new unique name per load, so two open previews never share a temp file.
                _filePath = Path.Combine(Path.GetTempPath(), Uuid.NewUuidV7().ToString() + ".pdf");

                var data = new QWApplicationData()
                {
                    FileName = _document.ApplicationFileName,
                    ViewName = _document.ApplicationView
                };

                var documentProcessor = new QWDocumentPdfProcessor(_document);
                documentProcessor.BindToData(data).ExportTo(_filePath);

                Preview.Load(_filePath);
            }
            catch (Exception ex)
            {
                // Any failure in export or viewing is reported and closes the dialog, so the user
                // never sees an empty preview.
                _logger.LogError(ex, "[{name}], Error creating preview for document '{documentName}'", nameof(LoadDocument), _document.Name);
                MessageBox.Show("Error creating preview." + Environment.NewLine + Environment.NewLine + ex.Message, "Preview",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                Close();
            }
        }

        private void PreviewDialog_FormClosed(object sender, FormClosedEventArgs e)
        {
            // File.Exists returns false for a null path. This covers a dialog closed before Load
            // set _filePath, and an export that failed before writing the file.
            if (File.Exists(_filePath))
            {
                File.Delete(_filePath);
            }
        }

        private void closeToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void printToolStripMenuItem_Click(object sender, EventArgs e)
        {
            using (PrintDialog printDialog = new PrintDialog())
            {
                printDialog.AllowSomePages = true;
                printDialog.AllowPrintToFile = true;
                printDialog.UseEXDialog = true;
                // Fresh settings start on the system default printer. The viewer prints with its
                // own PrinterSettings from InitializeComponent, and only the chosen printer name
                // is passed to it.
                printDialog.PrinterSettings = new System.Drawing.Printing.PrinterSettings();
                if (printDialog.ShowDialog() == DialogResult.OK)
                {
                    Preview.Print(printDialog.PrinterSettings.PrinterName);
                }
            }
        }

        private void saveAsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            using (SaveFileDialog saveDialog = new SaveFileDialog())
            {
                saveDialog.Filter = "PDF Files (*.pdf)|*.pdf|Word Documents (*.docx)|*.docx";
                saveDialog.DefaultExt = "pdf";
                saveDialog.AddExtension = true;
                // Suggests the document name with its extension swapped for .pdf, for example
                // "Report.docx" becomes "Report.pdf".
                saveDialog.FileName = Path.GetFileNameWithoutExtension(_document.Name) + ".pdf";
                if (saveDialog.ShowDialog() == DialogResult.OK)
                {
                    bool saved = false;
                    // Lower-cased so that ".PDF" or ".Docx" typed by the user still match. A typed
                    // extension such as ".txt" is kept by the dialog and falls to the unsupported
                    // branch.
                    var fileExt = Path.GetExtension(saveDialog.FileName).ToLower();
                    if (fileExt == ".pdf")
                    {
                        // Copies the already exported temp PDF, overwriting any existing target.
                        File.Copy(_filePath, saveDialog.FileName, true);
                        saved = true;
                    }
                    else if(fileExt == ".docx")
                    {
                        // Exports again from the document itself, not from the temp PDF.
                        SaveAsWord(saveDialog.FileName);
                        saved = true;
                    }
                    else
                    {
                        MessageBox.Show("Unsupported file format selected.", "Unsupported format", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }

                    if (saved)
                    {
                        // The run is recorded only when one of the two supported formats was
                        // chosen.
                        var repository = new QWDocumentRepository(_document.ApplicationFileName);
                        repository.RecordDocumentRun(_document, saveDialog.FileName, "Preview");
                    }
                }
            }
        }

        void SaveAsWord(string wordFilePath)
        {
            try
            {
                var data = new QWApplicationData()
                {
                    FileName = _document.ApplicationFileName,
                    ViewName = _document.ApplicationView
                };

                var documentProcessor = new QWDocumentWordProcessor(_document);
                // Uses the same data binding as LoadDocument, but with the Word processor.
                documentProcessor.BindToData(data).ExportTo(wordFilePath);
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "[{name}], Error saving preview to word '{documentName}'", nameof(SaveAsWord), _document.Name);
                MessageBox.Show("Error saving preview to word." + Environment.NewLine + Environment.NewLine + ex.Message, "Preview",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        void PreviewDialog_Load(object sender, EventArgs e)
        {
            try
            {
                // LoadDocument catches everything inside its own try. This handler only sees
                // exceptions raised by that catch block, such as from the message box or Close.
                LoadDocument();
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "[{name}], Error loading document '{documentName}'", nameof(PreviewDialog_Load), _document.Name);
                MessageBox.Show("Error creating preview." + Environment.NewLine + Environment.NewLine + ex.Message, "Preview",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Wires Load and FormClosed, which create and delete the temp PDF. ReferencePath is set to
        /// null here and later replaced by SetupPdfEngineForViewer.
        /// </summary>
        private void InitializeComponent()
        {
            Syncfusion.Windows.Forms.PdfViewer.MessageBoxSettings messageBoxSettings1 = new Syncfusion.Windows.Forms.PdfViewer.MessageBoxSettings();
            Syncfusion.Windows.PdfViewer.PdfViewerPrinterSettings pdfViewerPrinterSettings1 = new Syncfusion.Windows.PdfViewer.PdfViewerPrinterSettings();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(PreviewDialog));
            Syncfusion.Windows.Forms.PdfViewer.TextSearchSettings textSearchSettings1 = new Syncfusion.Windows.Forms.PdfViewer.TextSearchSettings();
            this.Preview = new Syncfusion.Windows.Forms.PdfViewer.PdfDocumentView();
            this.menuStrip1 = new MenuStrip();
            this.fileToolStripMenuItem = new ToolStripMenuItem();
            this.saveAsToolStripMenuItem = new ToolStripMenuItem();
            this.printToolStripMenuItem = new ToolStripMenuItem();
            this.toolStripMenuItem1 = new ToolStripSeparator();
            this.closeToolStripMenuItem = new ToolStripMenuItem();
            this.menuStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // Preview
            // 
            this.Preview.AutoScroll = true;
            this.Preview.BackColor = System.Drawing.Color.FromArgb(237, 237, 237);
            this.Preview.CursorMode = Syncfusion.Windows.Forms.PdfViewer.PdfViewerCursorMode.SelectTool;
            this.Preview.Dock = DockStyle.Fill;
            this.Preview.EnableContextMenu = true;
            this.Preview.HorizontalScrollOffset = 0;
            this.Preview.IsTextSearchEnabled = true;
            this.Preview.IsTextSelectionEnabled = true;
            this.Preview.Location = new System.Drawing.Point(2, 26);
            messageBoxSettings1.EnableNotification = true;
            this.Preview.MessageBoxSettings = messageBoxSettings1;
            this.Preview.MinimumZoomPercentage = 50;
            this.Preview.Name = "Preview";
            this.Preview.PageBorderThickness = 1;
            pdfViewerPrinterSettings1.Copies = 1;
            pdfViewerPrinterSettings1.PageOrientation = Syncfusion.Windows.PdfViewer.PdfViewerPrintOrientation.Auto;
            pdfViewerPrinterSettings1.PageSize = Syncfusion.Windows.PdfViewer.PdfViewerPrintSize.ActualSize;
            pdfViewerPrinterSettings1.PrintLocation = (System.Drawing.PointF)resources.GetObject("pdfViewerPrinterSettings1.PrintLocation");
            pdfViewerPrinterSettings1.ShowPrintStatusDialog = true;
            this.Preview.PrinterSettings = pdfViewerPrinterSettings1;
            this.Preview.ReferencePath = null;
            this.Preview.ScrollDisplacementValue = 0;
            this.Preview.ShowHorizontalScrollBar = true;
            this.Preview.ShowVerticalScrollBar = true;
            this.Preview.Size = new System.Drawing.Size(796, 422);
            this.Preview.SpaceBetweenPages = 8;
            this.Preview.TabIndex = 0;
            textSearchSettings1.CurrentInstanceColor = System.Drawing.Color.FromArgb(127, 255, 171, 64);
            textSearchSettings1.HighlightAllInstance = true;
            textSearchSettings1.OtherInstanceColor = System.Drawing.Color.FromArgb(127, 254, 255, 0);
            this.Preview.TextSearchSettings = textSearchSettings1;
            this.Preview.ThemeName = "Default";
            this.Preview.VerticalScrollOffset = 0;
            this.Preview.VisualStyle = Syncfusion.Windows.Forms.PdfViewer.VisualStyle.Default;
            this.Preview.ZoomMode = Syncfusion.Windows.Forms.PdfViewer.ZoomMode.Default;
            // 
            // menuStrip1
            // 
            this.menuStrip1.Items.AddRange(new ToolStripItem[] {
            this.fileToolStripMenuItem});
            this.menuStrip1.Location = new System.Drawing.Point(2, 2);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Size = new System.Drawing.Size(796, 24);
            this.menuStrip1.TabIndex = 1;
            this.menuStrip1.Text = "menuStrip1";
            // 
            // fileToolStripMenuItem
            // 
            this.fileToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] {
            this.saveAsToolStripMenuItem,
            this.printToolStripMenuItem,
            this.toolStripMenuItem1,
            this.closeToolStripMenuItem});
            this.fileToolStripMenuItem.Name = "fileToolStripMenuItem";
            this.fileToolStripMenuItem.Size = new System.Drawing.Size(37, 20);
            this.fileToolStripMenuItem.Text = "File";
            // 
            // saveAsToolStripMenuItem
            // 
            this.saveAsToolStripMenuItem.Name = "saveAsToolStripMenuItem";
            this.saveAsToolStripMenuItem.Size = new System.Drawing.Size(180, 22);
            this.saveAsToolStripMenuItem.Text = "Save As";
            this.saveAsToolStripMenuItem.Click += new EventHandler(this.saveAsToolStripMenuItem_Click);
            // 
            // printToolStripMenuItem
            // 
            this.printToolStripMenuItem.Name = "printToolStripMenuItem";
            this.printToolStripMenuItem.Size = new System.Drawing.Size(180, 22);
            this.printToolStripMenuItem.Text = "Print";
            this.printToolStripMenuItem.Click += new EventHandler(this.printToolStripMenuItem_Click);
            // 
            // toolStripMenuItem1
            // 
            this.toolStripMenuItem1.Name = "toolStripMenuItem1";
            this.toolStripMenuItem1.Size = new System.Drawing.Size(177, 6);
            // 
            // closeToolStripMenuItem
            // 
            this.closeToolStripMenuItem.Name = "closeToolStripMenuItem";
            this.closeToolStripMenuItem.Size = new System.Drawing.Size(180, 22);
            this.closeToolStripMenuItem.Text = "Close";
            this.closeToolStripMenuItem.Click += new EventHandler(this.closeToolStripMenuItem_Click);
            // 
            // PreviewDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(800, 450);
            this.Controls.Add(this.Preview);
            this.Controls.Add(this.menuStrip1);
            this.Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
            this.MainMenuStrip = this.menuStrip1;
            this.Name = "PreviewDialog";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Style.MdiChild.IconHorizontalAlignment = HorizontalAlignment.Center;
            this.Style.MdiChild.IconVerticalAlignment = System.Windows.Forms.VisualStyles.VerticalAlignment.Center;
            this.Text = "Document Preview";
            this.WindowState = FormWindowState.Maximized;
            this.FormClosed += new FormClosedEventHandler(this.PreviewDialog_FormClosed);
            this.Load += new EventHandler(this.PreviewDialog_Load);
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
