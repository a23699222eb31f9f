/*
 * User control that lists the report documents stored in one application file and runs the actions
 * on them. Every action goes through RunAction, which catches and reports errors. Most actions
 * work through a new QWDocumentRepository on ApplicationFileName and then reload the list with
 * LoadDocuments. UpdateActions enables New and Refresh only when an application is set, and the
 * document buttons only when a row is selected. It runs after every load and on each selection
 * change. Requests from an export to open target applications are passed on through
 * RequestOpenApplication.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using PELTENOR.Logging;
using PELTENOR.Shared;
using PELTENOR.UI.WinForms.Features.DataEntry;

namespace PELTENOR.DocComposer.UI
{
    /// <summary>
    /// Lists the report documents of one application and runs the actions on them: new (composer
    /// or imported Word document), edit in the composer, rename, duplicate, delete (unpublish) and
    /// export to other applications.
    /// </summary>
    public class ApplicationDocumentsView : UserControl
    {
        private static readonly QWLogger _logger = new QWLogger(typeof(ApplicationDocumentsView));
        private string _applicationFileName;
        private bool _showActionToolbar = true;

        /// <summary>
        /// Raised when an export asks for the target applications to be opened.
        /// </summary>
        public event EventHandler<RequestOpenApplicationEventArgs> RequestOpenApplication;

        /// <summary>
        /// With no application and no selection yet, UpdateActions disables every action button at
        /// start.
        /// </summary>
        public ApplicationDocumentsView()
        {
            InitializeComponent();
            UpdateActions();
        }

        /// <summary>
        /// Setting another application loads its documents.
        /// </summary>
        [DefaultValue(null)]
        public string ApplicationFileName
        {
            get => _applicationFileName;
            set
            {
                // Setting the same name again does not reload. Any other value reloads, and null
                // clears the list.
                if (_applicationFileName == value)
                    return;
                _applicationFileName = value;
                LoadDocuments();
            }
        }

        [DefaultValue(true)]
        public bool ShowActionToolbar
        {
            get => _showActionToolbar;
            // One assignment both stores the value and hides or shows the toolbar.
            set => ToolbarActions.Visible = _showActionToolbar = value;
        }

        /// <summary>
        /// MultiSelect is off, so at most one row is selected. Its first column holds the document
        /// name; the result is null when nothing is selected.
        /// </summary>
        private string SelectedDocumentName => ListDocuments.SelectedItems.Count == 0 ? null : ListDocuments.SelectedItems[0].Text;

        /// <summary>
        /// Lists the application's documents again; without an existing application file the list
        /// stays empty.
        /// </summary>
        public void LoadDocuments()
        {
            // The selected name is read before the items are cleared, so the same document can be
            // selected again after the reload.
            string selected = SelectedDocumentName;
            ListDocuments.BeginUpdate();
            try
            {
                ListDocuments.Items.Clear();
                // An empty name or a path with no file leaves the list empty, with no error.
                if (!string.IsNullOrEmpty(ApplicationFileName) && File.Exists(ApplicationFileName))
                {
                    foreach (var document in new QWDocumentRepository(ApplicationFileName).GetDocuments())
                    {
                        // The columns follow the designer order: name, type, view and last
                        // modified. A default LastModifiedUtc shows as an empty cell; any other
                        // value is shown in local time with the short date and time pattern.
                        var item = new ListViewItem(new[]
                        {
                            document.Name,
                            document.DocumentType == QWDocumentTypes.Word ? "Word template" : "Composer",
                            document.ApplicationView,
                            document.LastModifiedUtc == default ? string.Empty : document.LastModifiedUtc.ToLocalTime().ToString("g")
                        });
                        ListDocuments.Items.Add(item);
                        // Rows are selected again by name. A document renamed or deleted since the
                        // last load is left unselected.
                        item.Selected = document.Name == selected;
                    }
                }
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "[{name}], Error loading documents of '{file}'", nameof(LoadDocuments), ApplicationFileName);
                MessageBox.Show("Error loading documents." + Environment.NewLine + Environment.NewLine + ex.Message, "Report Documents", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            finally
            {
                // EndUpdate and UpdateActions sit in finally, so the list redraws and the buttons
                // follow the new selection even when loading failed.
                ListDocuments.EndUpdate();
                UpdateActions();
            }
        }

        private void UpdateActions()
        {
            bool hasApplication = !string.IsNullOrEmpty(ApplicationFileName);
            bool hasSelection = SelectedDocumentName != null;
            // New and Refresh need only an application name, not an existing file. The document
            // buttons need a selected row.
            ButtonNew.Enabled = ButtonRefresh.Enabled = hasApplication;
            ButtonEdit.Enabled = ButtonRename.Enabled = ButtonDuplicate.Enabled = ButtonDelete.Enabled = ButtonExport.Enabled = hasSelection;
        }

        private void OpenComposer(string documentName)
        {
            // ButtonNew passes an empty name here. Each save in the composer reloads the list
            // while the dialog is still open.
            using var dialog = new ComposerDialog(ApplicationFileName, documentName);
            dialog.AfterDocumentSaved += (s, e) => LoadDocuments();
            dialog.ShowDialog(this);
        }

        /// <summary>
        /// An imported Word document becomes a Word-template document that points at the chosen
        /// file; its properties are confirmed before it is published.
        /// </summary>
        private void ImportWordDocument()
        {
            // The dialog starts in the application's folder. GetDirectoryName returns null for a
            // root path, so the fallback is an empty string.
            using var fileDialog = new OpenFileDialog
            {
                Filter = "Word Documents (*.docx;*.docm;*.dotx;*.dotm)|*.docx;*.docm;*.dotx;*.dotm",
                Title = "Import Existing Word Document",
                InitialDirectory = Path.GetDirectoryName(ApplicationFileName) ?? string.Empty
            };
            if (fileDialog.ShowDialog(this) != DialogResult.OK)
                return;

            // The extension is lowercased, so "Report.DOCM" gives ".docm" and MacrosEnabled
            // becomes true. The document name is the file name without its extension, here
            // "Report".
            string extension = Path.GetExtension(fileDialog.FileName).ToLowerInvariant();
            var properties = new DocumentProperties
            {
                ApplicationFileName = ApplicationFileName,
                DocumentName = Path.GetFileNameWithoutExtension(fileDialog.FileName),
                DocumentType = QWDocumentTypes.Word,
                TemplateDocumentPath = fileDialog.FileName,
                MacrosEnabled = extension == ".docm" || extension == ".dotm"
            };
            // The properties object goes to the dialog, and it is converted and published only
            // when the dialog returns OK.
            using var propertiesDialog = new DocumentPropertiesDialog(properties);
            if (propertiesDialog.ShowDialog(this) != DialogResult.OK)
                return;

            ShowIfFailed(new QWDocumentRepository(ApplicationFileName).PublishDocument(properties.ToQWDocument()), "Import Word Document");
        }

        private void ShowIfFailed(OperationResult result, string caption)
        {
            // The list is reloaded whether or not the operation succeeded. Only a failure shows
            // its message.
            if (!result.Success)
                MessageBox.Show(result.Message, caption, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            LoadDocuments();
        }

        /// <summary>
        /// Each action reports its own error and leaves the list as it was loaded last.
        /// </summary>
        private void RunAction(string caption, Action action)
        {
            try
            {
                action();
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "[{name}], Error in '{caption}'", nameof(RunAction), caption);
                MessageBox.Show($"Error in {caption}." + Environment.NewLine + Environment.NewLine + ex.Message, caption, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void ButtonNew_Click(object sender, EventArgs e) => RunAction("New Document", () =>
        {
            using var dialog = new AddDocumentDialog { ApplicationFileName = ApplicationFileName };
            if (dialog.ShowDialog(this) != DialogResult.OK)
                return;

            // The composer type opens the composer with no document name. Any other type goes to
            // the Word import.
            if (dialog.DocumentType == QWDocumentTypes.Composer)
                OpenComposer(string.Empty);
            else
                ImportWordDocument();
        });

        private void ButtonEdit_Click(object sender, EventArgs e) => RunAction("Edit Document", () =>
        {
            // Double-clicking the list also lands here, which is why the selection is checked.
            if (SelectedDocumentName != null)
                OpenComposer(SelectedDocumentName);
        });

        private void ButtonRename_Click(object sender, EventArgs e) => RunAction("Rename Document", () =>
        {
            string oldName = SelectedDocumentName;
            using var inputBox = new InputBox();
            inputBox.SetTitle("Rename Document");
            inputBox.SetPrompt("New name of the document:");
            inputBox.SetDefaultValue(oldName);
            // Cancel or a blank name stops the rename. Otherwise the name is trimmed, so "  Q1 "
            // renames to "Q1".
            if (inputBox.ShowDialog(this) != DialogResult.OK || string.IsNullOrWhiteSpace(inputBox.Value))
                return;

            ShowIfFailed(new QWDocumentRepository(ApplicationFileName).RenameDocument(oldName, inputBox.Value.Trim()), "Rename Document");
        });

        private void ButtonDuplicate_Click(object sender, EventArgs e) => RunAction("Duplicate Document", () =>
            ShowIfFailed(new QWDocumentRepository(ApplicationFileName).PublishDuplicateOfDocument(SelectedDocumentName), "Duplicate Document"));

        private void ButtonDelete_Click(object sender, EventArgs e) => RunAction("Delete Document", () =>
        {
            string name = SelectedDocumentName;
            // Only a Yes answer goes on to unpublish the document.
            if (MessageBox.Show($"Delete the document '{name}'?", "Delete Document", MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
                return;

            ShowIfFailed(new QWDocumentRepository(ApplicationFileName).UnpublishDocument(name), "Delete Document");
        });

        private void ButtonExport_Click(object sender, EventArgs e) => RunAction("Export Document", () =>
        {
            var document = new QWDocumentRepository(ApplicationFileName).FindDocument(SelectedDocumentName);
            // The document may be gone since the list was loaded, so the list is reloaded instead
            // of opening the dialog.
            if (document == null)
            {
                LoadDocuments();
                return;
            }

            using var dialog = new ExportDocumentDialog(document);
            // The dialog's request is raised again with this control as the sender.
            dialog.RequestOpenApplication += (s, args) => RequestOpenApplication?.Invoke(this, args);
            dialog.ShowDialog(this);
        });

        #region Designer

        private IContainer components;
        private ToolStrip ToolbarActions;
        private ToolStripButton ButtonNew;
        private ToolStripButton ButtonEdit;
        private ToolStripButton ButtonRename;
        private ToolStripButton ButtonDuplicate;
        private ToolStripButton ButtonDelete;
        private ToolStripButton ButtonExport;
        private ToolStripButton ButtonRefresh;
        private ListView ListDocuments;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Buttons without an image show only their text; Rename and Refresh are built that way.
        /// </summary>
        private static ToolStripButton NewButton(string name, string text, Image image, EventHandler click) =>
            new ToolStripButton(text, image, click, name) { DisplayStyle = image == null ? ToolStripItemDisplayStyle.Text : ToolStripItemDisplayStyle.ImageAndText };

        /// <summary>
        /// The toolbar is added after the list, so it docks to the top edge first and the list
        /// fills the rest. Selection changes rerun UpdateActions.
        /// </summary>
        private void InitializeComponent()
        {
            ButtonNew = NewButton("ButtonNew", "New", Properties.Resources.ScrollAdd, ButtonNew_Click);
            ButtonEdit = NewButton("ButtonEdit", "Edit", Properties.Resources.ScrollEdit, ButtonEdit_Click);
            ButtonRename = NewButton("ButtonRename", "Rename", null, ButtonRename_Click);
            ButtonDuplicate = NewButton("ButtonDuplicate", "Duplicate", Properties.Resources.ScrollDuplicate, ButtonDuplicate_Click);
            ButtonDelete = NewButton("ButtonDelete", "Delete", Properties.Resources.ScrollDelete, ButtonDelete_Click);
            ButtonExport = NewButton("ButtonExport", "Export", Properties.Resources.QW6workstation, ButtonExport_Click);
            ButtonRefresh = NewButton("ButtonRefresh", "Refresh", null, (s, e) => LoadDocuments());
            ToolbarActions = new ToolStrip();
            ListDocuments = new ListView();
            ToolbarActions.SuspendLayout();
            SuspendLayout();

            ToolbarActions.GripStyle = ToolStripGripStyle.Hidden;
            ToolbarActions.Items.AddRange(new ToolStripItem[] { ButtonNew, ButtonEdit, ButtonRename, ButtonDuplicate, ButtonDelete, new ToolStripSeparator(), ButtonExport, ButtonRefresh });
            ToolbarActions.Name = "ToolbarActions";
            ToolbarActions.TabIndex = 0;

            ListDocuments.Columns.Add("Document", 250);
            ListDocuments.Columns.Add("Type", 120);
            ListDocuments.Columns.Add("View", 150);
            ListDocuments.Columns.Add("Last Modified", 150);
            ListDocuments.Dock = DockStyle.Fill;
            ListDocuments.FullRowSelect = true;
            ListDocuments.HideSelection = false;
            ListDocuments.MultiSelect = false;
            ListDocuments.Name = "ListDocuments";
            ListDocuments.TabIndex = 1;
            ListDocuments.View = View.Details;
            ListDocuments.SelectedIndexChanged += (s, e) => UpdateActions();
            ListDocuments.DoubleClick += ButtonEdit_Click;

            Controls.Add(ListDocuments);
            Controls.Add(ToolbarActions);
            Name = "ApplicationDocumentsView";
            Size = new Size(600, 400);
            ToolbarActions.ResumeLayout(false);
            ToolbarActions.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion
    }
}
