using Syncfusion.WinForms.Controls;
using System;
using PELTENOR.DocComposer.UI.Properties;
using PELTENOR.LegacyCOM.Interop.QWRep60;
using PELTENOR.Logging;
using PELTENOR.UI.WinForms.Infrastructure;

namespace PELTENOR.DocComposer.UI;

public partial class AddDocumentDialog : SfForm
{
    private readonly QWLogger _TimingLogger = new(typeof(AddDocumentDialog), true);

    static AddDocumentDialog()
    {
        ModuleInitializer.Initialize();
    }

    /// <summary>
    /// Only set when a create or import button closes the dialog with OK; on Cancel it keeps its
    /// previous value.
    /// </summary>
    public QWDocumentTypes DocumentType { get; private set; }

    /// <summary>
    /// Stored in the label, so it must be set before the dialog is shown, because Load reads it.
    /// </summary>
    public string ApplicationFileName
    {
        get => LabelApplicationFilepath.Text;
        set => LabelApplicationFilepath.Text = value;
    }

    public AddDocumentDialog()
    {
        InitializeComponent();
        ModuleInitializer.SetFormRuntimeStyle(this);
    }

    /// <summary>
    /// Cancel button was clicked, so return cancel to the client.
    /// </summary>
    private void BtnCancel_Click(object sender, EventArgs e)
    {
        DialogResult = System.Windows.Forms.DialogResult.Cancel;
        Close();
    }

    /// <summary>
    /// Add a new composer document
    /// </summary>
    private void BtnCreateDocument_Click(object sender, EventArgs e)
    {
        DocumentType = QWDocumentTypes.Composer;

        // Set before Close so that ShowDialog returns OK and the caller then reads DocumentType.
        DialogResult = System.Windows.Forms.DialogResult.OK;
        Close();
    }

    /// <summary>
    /// Add a new Word document
    /// </summary>
    private void BtnAddWordDocument_Click(object sender, EventArgs e)
    {
        DocumentType = QWDocumentTypes.Docx;

        DialogResult = System.Windows.Forms.DialogResult.OK;
        Close();
    }

    /// <summary>
    /// Form is loaded, so set the application title if available.
    /// </summary>
    private void AddDocumentDialog_Load(object sender, EventArgs e)
    {
        // The Load work is timed and logged through _TimingLogger.
        new ExecutionTimer(_TimingLogger, "AddDocumentDialog_Load").Using((timer) =>
        {
            // The repository is disposed when the lambda ends, after its title has been read.
            using var repository = new QWRepositoryWrapper();
            repository.Initialize(ApplicationFileName);
            LabelApplicationTitle.Text = repository.Title;
        });
    }
}
