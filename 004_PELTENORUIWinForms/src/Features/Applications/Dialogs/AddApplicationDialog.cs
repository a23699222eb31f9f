/*
 * A modal dialog that asks for an application title and a folder, then reports the file path built
 * from them. The folder starts as the last one picked in this process, or else the configured data
 * path, and the browse button updates it. OK closes the dialog with DialogResult.OK only when
 * validation puts no error on any field. Callers read ApplicationFileName and ApplicationTitle
 * after the dialog returns.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Syncfusion.WinForms.Controls;
using PELTENOR.UI.WinForms.Infrastructure;
using PELTENOR.Core.Configuration.Options;

namespace PELTENOR.UI.WinForms.Features.Applications.Dialogs;

public partial class AddApplicationDialog : SfForm
{
    /// <summary>
    /// Static, so the chosen folder is shared by every instance and carries over to the next dialog
    /// opened.
    /// </summary>
    private static string LastSelectedPath = string.Empty;

    static AddApplicationDialog()
    {
        ModuleInitializer.Initialize();
    }

    public AddApplicationDialog()
    {
        InitializeComponent();
        ModuleInitializer.SetFormRuntimeStyle(this);
        InitializeControls();
    }

    /// <summary>
    /// Trimmed folder plus trimmed title plus the .QWT extension: " C:\Data " and "Payroll " give
    /// C:\Data\Payroll.QWT.
    /// </summary>
    public string ApplicationFileName => Path.Combine(
        TextFileLocation.Text.Trim(),
        $"{TextTitle.Text.Trim()}.QWT");

    public string ApplicationTitle => TextTitle.Text.Trim();

    private void InitializeControls()
    {
        if (string.IsNullOrEmpty(LastSelectedPath))
        {
            // The configured data path is read only while no folder has been remembered yet.
            LastSelectedPath = SharedConfigOptions.Create().System.DataPath;
        }

        TextFileLocation.Text = LastSelectedPath;
    }

    private void BtnLocation_Click(object sender, EventArgs e)
    {
        using var dialog = new FolderBrowserDialog
        {
            Description = "Select the folder where the application files are located.",
            SelectedPath = LastSelectedPath,
            ShowNewFolderButton = true
        };

        // The keys are sent before ShowDialog, because ShowDialog blocks until the folder browser
        // closes.
        SendKeys.Send("{TAB}{TAB}{RIGHT}");

        // Cancelling leaves both the remembered folder and the text box unchanged.
        if (dialog.ShowDialog(this) != DialogResult.OK)
        {
            return;
        }

        LastSelectedPath = dialog.SelectedPath;
        TextFileLocation.Text = LastSelectedPath;
    }

    private void BtnOk_Click(object sender, EventArgs e)
    {
        if (ValidateForm())
        {
            DialogResult = DialogResult.OK;
            Close();
            return;
        }

        MessageBox.Show(
            "Please fix the errors before continuing.",
            "Validation Failed",
            MessageBoxButtons.OK,
            MessageBoxIcon.Warning);
    }

    private bool ValidateForm()
    {
        // Clears the error icons left by a previous OK attempt.
        formErrors.Clear();

        bool isValid = true;
        bool hasFileLocationError = false;
        bool hasTitleError = false;

        var fileLocation = TextFileLocation.Text ?? string.Empty;
        var fileLocationTrimmed = fileLocation.Trim();

        var titleRaw = TextTitle.Text ?? string.Empty;
        var titleTrimmed = titleRaw.Trim();

        if (string.IsNullOrWhiteSpace(fileLocation))
        {
            formErrors.SetError(TextFileLocation, "Please select a location.");
            hasFileLocationError = true;
            isValid = false;
        }

        if (string.IsNullOrWhiteSpace(titleRaw))
        {
            formErrors.SetError(TextTitle, "Please enter a title.");
            hasTitleError = true;
            isValid = false;
        }
        else if (titleTrimmed.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0)
        {
            formErrors.SetError(TextTitle, "The title contains invalid characters.");
            hasTitleError = true;
            isValid = false;
        }

        // The file system is checked only once both fields are non-blank and the title is a legal
        // file name, so Directory.Exists and File.Exists never see a blank location or a bad
        // title.
        if (!hasTitleError && !hasFileLocationError)
        {
            if (!Directory.Exists(fileLocationTrimmed))
            {
                formErrors.SetError(TextFileLocation, "The selected location does not exist.");
                isValid = false;
            }
            else if (File.Exists(ApplicationFileName))
            {
                // A file with the same title and extension is flagged on the title field, not on
                // the location.
                formErrors.SetError(TextTitle, "The application already exists.");
                isValid = false;
            }
        }

        return isValid;
    }
}
