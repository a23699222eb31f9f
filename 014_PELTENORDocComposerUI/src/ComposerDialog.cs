/*
 * Loads or creates a report document stored in an application file, edits it through navigation,
 * properties and preview views that share one DocumentController, and saves, previews or exports
 * it to Word. The Load event runs LoadOrCreateDocument, which may ask for the file, look the
 * document up in a QWDocumentRepository or build a new one, collect and validate its properties,
 * and map it into the views. From Shown onward, each Changed event from the controller sets
 * HasChanges, which puts an asterisk in the title. Saving, previewing and exporting each rebuild a
 * document from the views with QWDocumentUIMapper. Closing with unsaved changes asks whether to
 * save first.
 */
using PELTENOR.DocComposer.UI.Controls;
using PELTENOR.Logging;
using PELTENOR.LegacyCOM.Interop.QWAccess60;
using PELTENOR.UI.WinForms.Extensions;
using PELTENOR.UI.WinForms.Infrastructure;
using System;
using System.Windows.Forms;
using Syncfusion.WinForms.Controls;
using MouseEventArgs = System.Windows.Forms.MouseEventArgs;
using KeyEventArgs = System.Windows.Forms.KeyEventArgs;
using System.Drawing.Design;
using System.IO;
using System.ComponentModel;
namespace PELTENOR.DocComposer.UI
{
    public partial class ComposerDialog : SfForm
    {
        /// <summary>
        /// These are Win32 values. WndProc uses them to tell a maximize command apart from other
        /// system commands.
        /// </summary>
        private const int WM_SYSCOMMAND = 0x0112;
        private const int SC_MAXIMIZE = 0xF030;

        /// <summary>
        /// _timing is the logger handed to each ExecutionTimer around loading, saving and
        /// exporting. _logger records debug and error messages.
        /// </summary>
        private static readonly QWLogger _logger = new QWLogger(typeof(ComposerDialog));
        private static readonly QWLogger _timing = new QWLogger(typeof(ComposerDialog), true);
        /// <summary>
        /// A static constructor runs before the first instance is created or any static member is
        /// used, so ModuleInitializer.Initialize always comes before InitializeComponent.
        /// </summary>
        static ComposerDialog()
        {
            // Force to call ModuleInitializer.Initialize
            ModuleInitializer.Initialize();
        }

        /// <summary>
        /// Both properties are static, so every dialog shares them. Each constructor replaces them,
        /// which means the dialog constructed last owns them.
        /// </summary>
        internal static DocumentController DocumentController { get; private set; }
        internal static DocumentProperties DocumentProperties { get; private set; }
        /// <summary>
        /// Raised only at the end of SaveDocument, after PublishDocument returns without throwing.
        /// </summary>
        public event EventHandler AfterDocumentSaved;
        private bool _hasChanges;
        /// <summary>
        /// The setter calls SetTitle only when the value actually changes. Repeated Changed events
        /// therefore do not rewrite the title each time.
        /// </summary>
        private bool HasChanges
        {
            get => _hasChanges;
            set
            {
                if (_hasChanges == value)
                    return;

                _hasChanges = value;
                SetTitle();
            }
        }

        public ComposerDialog()
        {
            // InitializeComponent must run first, because the controller below is built from
            // DocumentView, NavigationView and PropertiesView, which it creates.
            InitializeComponent();
            // Call this whenever you create a SfForm or any Syncfusion WinForms control
            ModuleInitializer.SetFormRuntimeStyle(this);

            DocumentController = new DocumentController(DocumentView, NavigationView, PropertiesView);
            // These properties start empty, so LoadOrCreateDocument will ask the user to pick an
            // application file.
            DocumentProperties = new DocumentProperties();
        }

        /// <summary>
        /// this() runs first and builds the controller. The properties are then replaced with ones
        /// that carry the file and document name. A null or empty file name still leads to the file
        /// prompt.
        /// </summary>
        public ComposerDialog(string applicationFileName,
                string documentName)
            : this()
        {
            DocumentProperties = new DocumentProperties()
            {
                ApplicationFileName = applicationFileName,
                DocumentName = documentName
            };
        }

        /// <summary>
        /// While the window processes a maximize command, the handler is detached. Changed events
        /// raised by the resulting relayout then do not mark the document as changed.
        /// </summary>
        protected override void WndProc(ref Message m)
        {
            // Is maximization happening?
            bool isMaximizing = false;
            if (m.Msg == WM_SYSCOMMAND)
            {
                // The low four bits of wParam are masked off before comparing. For example, 0xF032
                // & 0xFFF0 gives 0xF030, which still counts as a maximize.
                var wParam = m.WParam.ToInt32() & 0xFFF0;
                if (wParam == SC_MAXIMIZE)
                {
                    isMaximizing = true;
                    // Unsubscribe
                    DocumentController.Changed -= DocumentController_Changed;
                }
            }

            base.WndProc(ref m);

            // The handler is reattached only after base.WndProc returns. The local flag ties this
            // to the same maximize message.
            if (isMaximizing)
                DocumentController.Changed += DocumentController_Changed;  // Resubscribe
        }

        /// <summary>
        /// The asterisk marks unsaved work. With the document name "Report1" and pending changes,
        /// the title reads "PELTENOR Application Document Editor [Report1] *".
        /// </summary>
        private void SetTitle()
        {
            // Without an application file name, the document name is left out of the title. The
            // designer's title is replaced on the first call.
            if (string.IsNullOrEmpty(DocumentProperties.ApplicationFileName))
            {
                Text = $"PELTENOR Application Document Editor {(HasChanges ? "*" : "")}";
            }
            else
            {
                Text = $"PELTENOR Application Document Editor [{DocumentProperties.DocumentName}] {(HasChanges ? "*" : "")}";
            }
        }

        /// <summary>
        /// Yes saves first, and a failed save cancels the close so the work is not lost. No closes
        /// and drops the changes. Cancel keeps the form open. The early Close calls in
        /// LoadOrCreateDocument pass through here with HasChanges false, so they show no prompt.
        /// </summary>
        protected override void OnClosing(CancelEventArgs e)
        {
            if (HasChanges)
            {
                DialogResult result = MessageBox.Show(
                    "You have unsaved changes. Do you want to save them before closing?",
                    "Unsaved Changes",
                    MessageBoxButtons.YesNoCancel,
                    MessageBoxIcon.Warning);

                if (result == DialogResult.Yes)
                {
                    try
                    {
                        SaveDocument();
                    }
                    catch (Exception ex)
                    {
                        MessageBox.Show("Error saving document." + Environment.NewLine + Environment.NewLine + ex.Message, "Save", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        e.Cancel = true;
                    }
                }
                else if (result == DialogResult.Cancel)
                {
                    e.Cancel = true;
                }
            }
            base.OnClosing(e);
        }

        private void OnDocumentChanged()
        {
            HasChanges = true;
        }

        /// <summary>
        /// Fills the two header labels. When the file is missing or does not exist, it returns
        /// early and SetTitle is not called.
        /// </summary>
        private void UpdateApplicationInfoFromProperties()
        {
            if (DocumentProperties == null || string.IsNullOrEmpty(DocumentProperties.ApplicationFileName))
            {
                LabelApplicationFilePath.Text = $"Missing appplication file";
                LabelApplicationInfo.Text = $"Missing application file";
                return;
            }

            LabelApplicationFilePath.Text = DocumentProperties.ApplicationFileName;

            if (!File.Exists(DocumentProperties.ApplicationFileName))
            {
                LabelApplicationInfo.Text = $"Application file does not exist.";
                return;
            }

            // The file is opened read-only just to read its Title, and the connection is disposed
            // afterwards. For example, a title "Line QA" with ViewName "Daily" shows "Line QA
            // [Daily]".
            using (var conn = new ConnectionWrapper())
            {
                conn.OpenFileReadOnly(DocumentProperties.ApplicationFileName);
                string appInfo = conn.Title;
                if (!string.IsNullOrEmpty(DocumentProperties.ViewName))
                {
                    appInfo += $" [{DocumentProperties.ViewName}]";
                }
                LabelApplicationInfo.Text = $"{appInfo}";
            }
            // Update window title
            SetTitle();
        }

        private void LoadOrCreateDocument()
        {
            new ExecutionTimer(_timing, nameof(LoadOrCreateDocument)).Using((timer) =>
            {

                HasChanges = false;
                // The handler is detached so that mapping a loaded document into the views is not
                // counted as a user change. Shown attaches it after Load has finished.
                DocumentController.Changed -= DocumentController_Changed;
                if (string.IsNullOrEmpty(DocumentProperties.ApplicationFileName))
                {
                    _logger.LogDebug($"[{{name}}], No application file name provided.", nameof(LoadOrCreateDocument));
                    openFileDialog.Title = "Open Quality Window Application";
                    openFileDialog.Filter = "Quality Window Files (*.QWT;*.QWT6)|*.QWT;*.QWT6";
                    // Cancelling the file picker closes the dialog without loading anything.
                    if (openFileDialog.ShowDialog(this) == DialogResult.Cancel)
                    {
                        _logger.LogDebug($"[{{name}}], No application file name provided.", nameof(LoadOrCreateDocument));
                        Close();
                        return;
                    }
                    DocumentProperties.ApplicationFileName = openFileDialog.FileName;
                }

                if (!File.Exists(DocumentProperties.ApplicationFileName))
                {
                    _logger.LogError($"[{{name}}], Application file does not exist. '{{filename}}'",
                        nameof(LoadOrCreateDocument),
                        DocumentProperties.ApplicationFileName);
                    MessageBox.Show("The application file does not exist." + Environment.NewLine + Environment.NewLine + "'" + DocumentProperties.ApplicationFileName + "'", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    Close();
                    return;
                }

                var repo = new QWDocumentRepository(DocumentProperties.ApplicationFileName);
                // When no document with this name exists in the file, a new one is created and
                // marked IsNew.
                var document = repo.FindDocument(DocumentProperties.DocumentName);
                if (document == null)
                {
                    document = new QWDocument();
                    document.ApplicationFileName = DocumentProperties.ApplicationFileName;
                    document.Name = DocumentProperties.DocumentName;
                    document.IsNew = true;
                }

                QWDocument loadedDocument = document;
                // A new document gets its properties from the dialog. An existing one copies its
                // stored properties into DocumentProperties and is mapped into the views through
                // the controller.
                if (loadedDocument.IsNew)
                {
                    // Ask the user for the document properties
                    using var dialog = new DocumentPropertiesDialog(DocumentProperties);
                    if (dialog.ShowDialog(this) == DialogResult.Cancel)
                    {
                        _logger.LogDebug($"[{{name}}], User canceled opening new document.", nameof(LoadOrCreateDocument));
                        Close();
                        return;
                    }
                }
                else
                {
                    DocumentProperties.FromQWDocument(loadedDocument);
                    DocumentProperties.IsNew = false;

                    var mapper = new QWDocumentUIMapper(DocumentController);
                    mapper.MapDocumentToUI(loadedDocument);
                }

                // Validate document properties
                var validationResult = DocumentProperties.Validate();

                // Invalid properties reopen the dialog, and the corrected result is saved at once.
                // A new document that passes validation is not saved here.
                if (!validationResult.IsValid)
                {
                    validationResult.ShowValidationErrors("Opening the document properties dialog to allow you to fix the issues.");
                    using var dialog = new DocumentPropertiesDialog(DocumentProperties);
                    if (dialog.ShowDialog(this) == DialogResult.Cancel)
                    {
                        _logger.LogDebug($"[{{name}}], User canceled opening new document.", nameof(LoadOrCreateDocument));
                        Close();
                        return;
                    }
                    SaveDocument();
                }

                // We are done with loading an already saved document.
                // No user changes so far
                HasChanges = false;
                UpdateApplicationInfoFromProperties();
            });
        }

        /// <summary>
        /// The document is rebuilt from the current state of the views and published to the
        /// application file. Exceptions are not caught here; callers report them. If
        /// PublishDocument throws, HasChanges stays true and AfterDocumentSaved is not raised.
        /// </summary>
        private void SaveDocument()
        {
            new ExecutionTimer(_timing, nameof(SaveDocument)).Using((timer) =>
            {
                var mapper = new QWDocumentUIMapper(DocumentController);
                var document = mapper.MapUIToDocument();
                var repository = new QWDocumentRepository(DocumentProperties.ApplicationFileName);
                repository.PublishDocument(document);
                HasChanges = false;
                AfterDocumentSaved?.Invoke(this, EventArgs.Empty);
            });
        }

        private void ExportToWord()
        {
            new ExecutionTimer(_timing, nameof(ExportToWord)).Using((timer) =>
            {
                var filter = "Word Document (*.docx)|*.docx";

                // The macro-enabled format is offered only when DocumentProperties.MacrosEnabled
                // is set.
                if (DocumentProperties.MacrosEnabled)
                    filter += "|Word Macro-Enabled Document (*.docm)|*.docm";

                var dialog = new SaveFileDialog
                {
                    Filter = filter,
                    Title = "Save Document As Word Template",
                    FileName = DocumentProperties.DocumentName,
                    InitialDirectory = Path.GetDirectoryName(DocumentProperties.ApplicationFileName)
                        ?? Path.GetPathRoot(DocumentProperties.ApplicationFileName)
                };

                // Cancelling the save dialog exits before the views are mapped, so nothing is
                // written.
                if (dialog.ShowDialog(this) != DialogResult.OK)
                    return;

                var mapper = new QWDocumentUIMapper(DocumentController);
                var document = mapper.MapUIToDocument();
                var wordProcessor = new QWDocumentWordProcessor(document);
                wordProcessor.ExportTo(dialog.FileName);
            });

        }
        /// <summary>
        /// Change tracking starts only here, after Load has finished, so loading never marks the
        /// document as changed.
        /// </summary>
        private void ComposerDialog_Shown(object sender, EventArgs e)
        {
            DocumentController.Changed += DocumentController_Changed;
        }

        /// <summary>
        /// Changed events raised while the user drags the window border are ignored until
        /// ResizeEnd.
        /// </summary>
        private void ComposerDialog_ResizeBegin(object sender, EventArgs e)
        {
            // Unsubscribe
            DocumentController.Changed -= DocumentController_Changed;
        }

        private void ComposerDialog_ResizeEnd(object sender, EventArgs e)
        {
            // Resubscribe
            DocumentController.Changed += DocumentController_Changed;
        }

        /// <summary>
        /// Any exception thrown while loading is logged and shown, and the form stays open with
        /// whatever had been loaded by then.
        /// </summary>
        private void ComposerDialog_Load(object sender, EventArgs e)
        {
            try
            {
                LoadOrCreateDocument();
            }
            catch (Exception ex)
            {
                _logger.LogError($"[{{name}}], Error loading document.", nameof(ComposerDialog_Load));
                MessageBox.Show("Error loading document." + Environment.NewLine + Environment.NewLine + ex.Message, "Loading Document", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void DocumentController_Changed(object sender, EventArgs e)
        {
            OnDocumentChanged();
        }

        private void BtnClose_Click(object sender, EventArgs e)
        {
            Close();
        }

        /// <summary>
        /// The preview maps the current views without saving, so HasChanges is left as it was.
        /// </summary>
        private void BtnPreview_Click(object sender, EventArgs e)
        {
            try
            {
                var mapper = new QWDocumentUIMapper(DocumentController);
                var document = mapper.MapUIToDocument();
                var preview = new PreviewDialog(document);
                preview.ShowDialog(this);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error creating preview." + Environment.NewLine + Environment.NewLine + ex.Message, "Preview", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Confirming the properties dialog saves straight away, then refreshes the header labels
        /// and the title. Cancelling changes nothing.
        /// </summary>
        private void BtnProperties_Click(object sender, EventArgs e)
        {
            try
            {
                using var dlg = new DocumentPropertiesDialog(DocumentProperties);
                if (dlg.ShowDialog(this) == DialogResult.Cancel)
                    return;

                SaveDocument();
                UpdateApplicationInfoFromProperties();
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error opening document properties." + Environment.NewLine + Environment.NewLine + ex.Message, "Document Properties", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Failures are reported in a message box, and HasChanges stays true so the close prompt
        /// still appears later.
        /// </summary>
        private void BtnSave_Click(object sender, EventArgs e)
        {
            try
            {
                SaveDocument();
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error saving document." + Environment.NewLine + Environment.NewLine + ex.Message, "Save", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Errors from the save dialog, the mapping or the Word export are all reported here.
        /// </summary>
        private void BtnExportToWord_Click(object sender, EventArgs e)
        {
            try
            {
                ExportToWord();
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error exporting document." + Environment.NewLine + Environment.NewLine + ex.Message, "Export", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
    }
}
