/*
 * Lets COM callers list and produce documents defined for an application file. RunDocument drives
 * the whole flow. It picks a document by name or through a selection dialog, and an output path as
 * given or through a save dialog. It refuses a path equal to the Word template, then creates a
 * processor, binds it to the application's data and view, exports, and records the run. A user
 * cancelling at any step returns quietly. Errors are shown in a message box when interactive and
 * rethrown otherwise.
 */
using PELTENOR.DocComposer;
using PELTENOR.DocComposer.UI;
using QW.Logging;
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace PELTENOR.Interop.DocComposer
{
    [ComVisible(true)]
    [Guid("970ECE47-FD97-4D54-B25F-E6505DA10309")]
    [ClassInterface(ClassInterfaceType.None)]
    public class QWDocComposerClient : IQWDocComposerClient
    {
        private static readonly QWLogger _Logger = new QWLogger(typeof(QWDocComposerClient));

        /// <summary>
        /// Returns only the document names. Unlike RunDocument, this method logs every failure and
        /// then rethrows it to the caller.
        /// </summary>
        public string[] GetDocuments(string applicationFileName)
        {
            try
            {
                return new QWDocumentRepository(applicationFileName)
                    .GetDocuments()
                    .Select((d) => d.Name)
                    .ToArray();
            }
            catch (Exception ex)
            {
                _Logger.LogError(ex, "[{name}], Error getting documents for application '{applicationFileName}'", nameof(GetDocuments), applicationFileName);
                throw;
            }
        }

        /// <summary>
        /// Uses the document's DefaultOutputPath when it is set and exists. Otherwise it uses the
        /// application file's folder, e.g. 'C:\Apps\plant.app' gives 'C:\Apps'. GetDirectoryName
        /// returns null for a root path, and in that case the path root is used.
        /// </summary>
        private string GetDefaultOutputPath(QWDocument document)
        {
            if (document == null)
            {
                throw new ArgumentNullException(nameof(document));
            }

            if (string.IsNullOrEmpty(document.DefaultOutputPath) || !Directory.Exists(document.DefaultOutputPath))
            {
                return Path.GetDirectoryName(document.ApplicationFileName) ?? Path.GetPathRoot(document.ApplicationFileName);
            }

            return document.DefaultOutputPath;
        }

        /// <summary>
        /// Shows a save dialog whose first filter matches the document's default output type. It
        /// returns the chosen path, or an empty string when the dialog is cancelled.
        /// </summary>
        private string GetOutputFileName(QWDocument document)
        {
            var outputPath = string.Empty;
            using (SaveFileDialog saveFileDialog = new SaveFileDialog())
            {
                string docFilter = "Word Document (*.docx)|*.docx";
                // The .docm filter is offered only for macro-enabled documents, and it sits second
                // in docFilter, which FilterIndex 2 relies on below.
                if (document.MacrosEnabled)
                {
                    docFilter += "|Macro-Enabled Word Document (*.docm)|*.docm";
                }
                if (document.DefaultOutputType == QWDocumentOutputTypes.PDF)
                {
                    saveFileDialog.Filter = "PDF Files (*.pdf)|*.pdf|" + docFilter;
                    saveFileDialog.DefaultExt = "pdf";
                }
                else
                {
                    saveFileDialog.Filter = docFilter + "|PDF Files (*.pdf)|*.pdf";
                    // FilterIndex is one-based, so 2 preselects the .docm entry, which exists only
                    // because MacrosEnabled added it above. Otherwise the first entry, .docx,
                    // stays selected.
                    if (document.MacrosEnabled && !string.IsNullOrEmpty(document.TemplatePath) && document.TemplatePath.EndsWith(".docm", StringComparison.InvariantCultureIgnoreCase))
                    {
                        saveFileDialog.FilterIndex = 2;
                        saveFileDialog.DefaultExt = "docm";
                    }
                    else
                    {
                        saveFileDialog.DefaultExt = "docx";
                    }
                }

                DateTime now = DateTime.UtcNow;

                saveFileDialog.Title = "Save Document";

                // The suggested name is the document name, an underscore, and the current UTC date
                // as eight digits of year, month and day. The extension comes from the selected
                // filter.
                saveFileDialog.FileName = string.Format("{0}_{1:yyyyMMdd}", document.Name, now);
                saveFileDialog.InitialDirectory = GetDefaultOutputPath(document);
                saveFileDialog.OverwritePrompt = true;

                if (saveFileDialog.ShowDialog() == DialogResult.OK)
                {
                    outputPath = saveFileDialog.FileName;

                    var ext = Path.GetExtension(outputPath).ToLower();
                    // Any other extension is replaced, e.g. 'report.txt' becomes 'report.docx',
                    // and a name with no extension gains .docx.
                    if (ext != ".docx" && ext != ".docm" && ext != ".pdf")
                    {
                        outputPath = Path.ChangeExtension(outputPath, ".docx");
                    }
                }
            }
            return outputPath;
        }

        /// <summary>
        /// Applies only to Word documents. While the chosen path equals the template path, compared
        /// as strings ignoring case, the user is asked to pick again. Answering No, or cancelling
        /// the new save dialog, yields an empty string, which the caller treats as cancellation.
        /// </summary>
        private string EnsureFilePathDoesNotOverrideTemplate(QWDocument document, string outputPath)
        {
            if (document == null)
            {
                throw new ArgumentNullException(nameof(document));
            }

            if (string.IsNullOrEmpty(outputPath))
            {
                return outputPath;
            }

            if (document.DocumentType != QWDocumentTypes.MSWord)
            {
                return outputPath;
            }

            while (outputPath.Equals(document.TemplatePath, StringComparison.InvariantCultureIgnoreCase))
            {
                var answer = MessageBox.Show("The file have chosen would overwrite the template used in producing this document." + Environment.NewLine + Environment.NewLine +
                    "Do you want to select another file?", "Overwrite Template", MessageBoxButtons.YesNo, MessageBoxIcon.Warning);

                if (answer == DialogResult.No)
                {
                    return string.Empty;
                }

                // A new choice comes back through GetOutputFileName, and the loop checks it
                // against the template again before accepting it.
                outputPath = GetOutputFileName(document);

                if (string.IsNullOrEmpty(outputPath))
                {
                    break;
                }
            }

            return outputPath;
        }

        private string GetDocumentFromSelectionDialog(string applicationFileName)
        {
            _Logger.LogDebug("[{name}] Showing document selection dialog for application '{applicationFileName}'", nameof(GetDocumentFromSelectionDialog), applicationFileName);

            using (var dialog = new DocumentSelectorDialog(applicationFileName))
            {
                // Any result other than OK, including closing the dialog, comes back as an empty
                // string, which RunDocument treats as cancellation.
                return dialog.ShowDialog() == DialogResult.OK ? dialog.SelectedDocument : string.Empty;
            }
        }

        public void RunDocument(string applicationFileName, string documentName, string outputPath)
        {
            try
            {
                // This ArgumentNullException is caught by the method's own handler below, so an
                // interactive caller sees it as a message box rather than an exception.
                if (string.IsNullOrWhiteSpace(applicationFileName))
                {
                    throw new ArgumentNullException(nameof(applicationFileName));
                }

                if (string.IsNullOrWhiteSpace(documentName))
                {
                    documentName = GetDocumentFromSelectionDialog(applicationFileName);
                    if (string.IsNullOrWhiteSpace(documentName))
                    {
                        // User cancelled the selection
                        return;
                    }
                }

                var repository = new QWDocumentRepository(applicationFileName);
                // A name with no matching document becomes a FileNotFoundException, which is
                // handled like any other failure.
                var document = repository.FindDocument(documentName)
                    ?? throw new FileNotFoundException($"Document '{documentName}' not found.", documentName);

                if (string.IsNullOrWhiteSpace(outputPath))
                {
                    outputPath = GetOutputFileName(document);
                    if (string.IsNullOrEmpty(outputPath))
                    {
                        return;
                    }
                }

                // The template check also runs on a path passed in by the caller, not just on one
                // picked in the dialog.
                outputPath = EnsureFilePathDoesNotOverrideTemplate(document, outputPath);
                if (string.IsNullOrEmpty(outputPath))
                {
                    // User cancelled the override
                    return;
                }

                var processor = QWDocumentProcessorFactory.CreateDocumentProcessor(document, outputPath);

                var appData = new QWApplicationData()
                {
                    FileName = applicationFileName,
                    ViewName = document.ApplicationView
                };

                // The run is recorded only after the export returns, so an export that throws
                // leaves no run entry.
                processor.BindToData(appData).ExportTo(outputPath);

                repository.RecordDocumentRun(document, outputPath, "Run");

                // Outside an interactive session, the method ends after recording the run, with no
                // prompt.
                if (Environment.UserInteractive)
                {
                    var result = MessageBox.Show("Document '" + documentName + "' has been saved to '" + outputPath + "'." + Environment.NewLine + Environment.NewLine +
                        "Do you want to open the document?", "Document Saved", MessageBoxButtons.YesNo, MessageBoxIcon.Question);

                    if (result == DialogResult.Yes)
                    {
                        // A failure to open the saved file is reported on its own and never
                        // reaches the outer handler, since the document was already exported and
                        // recorded.
                        try
                        {
                            Process.Start(outputPath);
                        }
                        catch (Exception ex)
                        {
                            _Logger.LogError(ex, "[{name}], Error opening document '{document}'", nameof(RunDocument), documentName);
                            MessageBox.Show("Error opening document '" + documentName + "'." + Environment.NewLine + ex.Message,
                                "Error Opening Document", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                _Logger.LogError(ex, "[{name}], Error running document '{document}'", nameof(RunDocument), documentName);
                // Interactive callers get the error in a message box, and the method then returns
                // normally. Non-interactive callers get the original exception rethrown.
                if (Environment.UserInteractive)
                {
                    MessageBox.Show("An error occurred while running the document '" + documentName + "'." + Environment.NewLine + Environment.NewLine + ex.Message,
                        "Error Running Document", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                else
                {
                    throw;
                }
            }
        }
    }
}
