/*
 * Builds a dialog that copies one document from its source application repository into each target
 * application file the user lists. Each list row holds a target's repository title as its text and
 * its file path as the second sub-item, and Export reads only that path. For each target the
 * document is reloaded from the source repository by name, renamed if the target already has that
 * name, stripped of a view the target lacks, given copies of its relative image files, and then
 * published. Failures are collected per target; only when none occur can RequestOpenApplication
 * fire and the dialog close.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using PELTENOR.LegacyCOM.Interop.QWDlg60;
using PELTENOR.LegacyCOM.Interop.QWRep60;
using PELTENOR.Logging;
using PELTENOR.UI.WinForms.Infrastructure;
using Syncfusion.WinForms.Controls;

namespace PELTENOR.DocComposer.UI;

public class ExportDocumentDialog : SfForm
{
    private static readonly QWLogger _logger = new(typeof(ExportDocumentDialog));
    /// <summary>
    /// Only Name and ApplicationFileName are read from this document; each export reloads a fresh
    /// copy from the source repository.
    /// </summary>
    private readonly QWDocument _documentToExport;

    static ExportDocumentDialog()
    {
        // Runs once, before the first dialog of this type is created.
        ModuleInitializer.Initialize();
    }

    public ExportDocumentDialog(QWDocument documentToExport)
    {
        InitializeComponent();
        this.SetFormRuntimeStyle();

        // A null document is rejected here, so the handlers never need to check for one.
        _documentToExport = documentToExport ?? throw new ArgumentNullException(nameof(documentToExport));
    }

    /// <summary>
    /// Raised once per target path and then once for the source application, only after every
    /// export succeeded with the open option checked.
    /// </summary>
    public event EventHandler<RequestOpenApplicationEventArgs>? RequestOpenApplication;

    private void ButtonAddApplication_Click(object? sender, EventArgs e)
    {
        using var dialog = new OpenDialogWrapper();
        var fileName = dialog.GetOpenFileName(_documentToExport.ApplicationFileName, false);

        // An empty result adds no row.
        if (String.IsNullOrEmpty(fileName))
        {
            return;
        }

        using QWRepositoryWrapper repository = new();
        // The chosen file is opened only to read its Title for the first column; the same file can
        // be added more than once, giving one row and one export each.
        repository.Initialize(fileName);

        ListViewItem item = new(repository.Title);
        item.SubItems.Add(fileName);
        ListExportLocations.Items.Add(item);
    }

    private void ButtonRemove_Click(object? sender, EventArgs e)
    {
        if (ListExportLocations.SelectedItems.Count == 0)
        {
            return;
        }

        // MultiSelect is off, so at most one row is selected and removed.
        ListExportLocations.Items.Remove(ListExportLocations.SelectedItems[0]);
    }

    private void ButtonClear_Click(object? sender, EventArgs e)
    {
        ListExportLocations.Items.Clear();
    }

    private void ButtonExport_Click(object? sender, EventArgs e)
    {
        if (ListExportLocations.Items.Count == 0)
        {
            MessageBox.Show(
                "Please add at least one export location before exporting.",
                "No Export Locations",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning);
            return;
        }

        // Targets are exported in list order. A failed export is logged and reported, and the
        // remaining targets are still exported.
        var failedTargets = new List<string>();
        foreach (ListViewItem item in ListExportLocations.Items)
        {
            var targetApplicationFileName = item.SubItems[1].Text;
            // Rows with an empty path are skipped rather than reported.
            if (String.IsNullOrEmpty(targetApplicationFileName))
            {
                continue;
            }

            try
            {
                // If the document is not found in the source repository, this returns without
                // publishing and the target is not counted as failed.
                ExportToApplication(targetApplicationFileName);
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "[{name}], Export to {fileName} failed", nameof(ButtonExport_Click), targetApplicationFileName);
                failedTargets.Add($"{targetApplicationFileName}: {ex.Message}");
            }
        }

        if (failedTargets.Count > 0)
        {
            MessageBox.Show(
                "Export failed for the following applications:" + Environment.NewLine + String.Join(Environment.NewLine, failedTargets),
                "Export Failed",
                MessageBoxButtons.OK,
                MessageBoxIcon.Error);
            // The dialog stays open after any failure and no application is opened, even for
            // targets that succeeded.
            return;
        }

        MessageBox.Show("Export completed successfully.", "Export Success", MessageBoxButtons.OK, MessageBoxIcon.Information);

        if (CheckOpenApplications.Checked)
        {
            foreach (ListViewItem item in ListExportLocations.Items)
            {
                var targetApplicationFileName = item.SubItems[1].Text;
                if (String.IsNullOrEmpty(targetApplicationFileName))
                {
                    continue;
                }

                RequestOpenApplication?.Invoke(this, new RequestOpenApplicationEventArgs(targetApplicationFileName));
            }

            // The source application is requested last, after every target.
            RequestOpenApplication?.Invoke(this, new RequestOpenApplicationEventArgs(_documentToExport.ApplicationFileName));
        }

        Close();
    }

    private void ExportToApplication(string fileName)
    {
        _logger.LogInfo("[{name}], Exporting document to application: {fileName}", nameof(ExportToApplication), fileName);

        // The document is loaded again for each target, so renames and view changes made for one
        // target do not carry into the next.
        var sourceRepository = new QWDocumentRepository(_documentToExport.ApplicationFileName);
        var newDocument = sourceRepository.FindDocument(_documentToExport.Name);

        if (newDocument is null)
        {
            return;
        }

        // Save the document to the target application
        var repository = new QWDocumentRepository(fileName);

        // Change the Document's application name to the target application
        newDocument.ApplicationFileName = fileName;

		// Make sure the name is unique in the target document repository
		var originalDocumentName = _documentToExport.Name;
	    // Suffixes are built from the original name, so they never stack: if "Report" and "Report
	    // (1)" exist, the loop tries "Report (1)" and then settles on "Report (2)".
	    var counter = 1;
		while (repository.DocumentExists(newDocument.Name))
		{
			newDocument.Name = $"{originalDocumentName} ({counter})";
			counter++;
		}
		
        // Make sure the view exists in the target document repository
        if (!String.IsNullOrEmpty(newDocument.ApplicationView))
        {
            using QWRepositoryWrapper viewRepository = new();
            viewRepository.Initialize(fileName);
            // View names are matched ignoring case; a view the target lacks is cleared rather than
            // failing the export.
            var viewExists = viewRepository.GetApplicationViews().Any(v => v.Equals(newDocument.ApplicationView, StringComparison.InvariantCultureIgnoreCase));
            if (!viewExists)
            {
                _logger.LogDebug("[{name}], View not found for exported document '{documentName}'", nameof(ExportToApplication), originalDocumentName);
	            newDocument.ApplicationView = null;
            }
        }

        // Copy over images
        foreach (var imagePath in newDocument.GetAllImagePaths())
        {
            // Only relative image paths are copied; rooted paths are left pointing where they
            // already are.
            if (Path.IsPathRooted(imagePath))
            {
                continue;
            }

            // GetDirectoryName returns null for a root path, so the root itself is used instead.
            var sourceDirectory = Path.GetDirectoryName(_documentToExport.ApplicationFileName) ?? Path.GetPathRoot(_documentToExport.ApplicationFileName)!;
            var absoluteSourcePath = Path.Combine(sourceDirectory, imagePath);

            var destinationDirectory = Path.GetDirectoryName(fileName) ?? Path.GetPathRoot(fileName)!;
            var absoluteTargetPath = Path.Combine(destinationDirectory, imagePath);

            // An existing file at the destination is kept as is and never overwritten.
            if (File.Exists(absoluteTargetPath))
            {
                _logger.LogDebug("[{name}], Image already exists at destination: {destinationPath}", nameof(ExportToApplication), absoluteTargetPath);
	            continue;
            }

            if (!File.Exists(absoluteSourcePath))
            {
                _logger.LogDebug("[{name}], Image not found at source: {sourcePath}", nameof(ExportToApplication), absoluteSourcePath);
                continue;
            }

            _logger.LogDebug("[{name}], Copying image from {sourcePath} to {destinationPath}", nameof(ExportToApplication), absoluteSourcePath, absoluteTargetPath);
            // Creates any subfolders in the relative path, such as the folder in
            // "images\logo.png", before copying.
            Directory.CreateDirectory(Path.GetDirectoryName(absoluteTargetPath)!);
            File.Copy(absoluteSourcePath, absoluteTargetPath);
        }

        // Publish the document in the target document repository
        repository.PublishDocument(newDocument);
    }

    private void ButtonCancel_Click(object? sender, EventArgs e)
    {
        Close();
    }

    protected override void Dispose(bool disposing)
    {
        if (disposing && components is not null)
        {
            components.Dispose();
        }
        base.Dispose(disposing);
    }

    private IContainer? components = null;
    private Label label1;
    private Controls.HorizontalLine horizontalLine1;
    /// <summary>
    /// Each row's text is the application title and SubItems[1] is the file path that Export reads.
    /// </summary>
    private ListView ListExportLocations;
    private ColumnHeader columnHeader2;
    private ColumnHeader columnHeader3;
    private Button ButtonCancel;
    private Button ButtonExport;
    private Button ButtonAddApplication;
    private CheckBox CheckOpenApplications;
    private Button ButtonRemove;
    private Button ButtonClear;

    /// <summary>
    /// Adds columnHeader3 ("Application Title") before columnHeader2 ("Path"), so the path lands in
    /// the second column that Export reads; the open-applications option starts checked.
    /// </summary>
    private void InitializeComponent()
    {
        this.label1 = new System.Windows.Forms.Label();
        this.horizontalLine1 = new PELTENOR.DocComposer.UI.Controls.HorizontalLine();
        this.ListExportLocations = new System.Windows.Forms.ListView();
        this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
        this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
        this.ButtonCancel = new System.Windows.Forms.Button();
        this.ButtonExport = new System.Windows.Forms.Button();
        this.ButtonAddApplication = new System.Windows.Forms.Button();
        this.CheckOpenApplications = new System.Windows.Forms.CheckBox();
        this.ButtonRemove = new System.Windows.Forms.Button();
        this.ButtonClear = new System.Windows.Forms.Button();
        this.SuspendLayout();
        // 
        // label1
        // 
        this.label1.AutoSize = true;
        this.label1.Font = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
        this.label1.Location = new System.Drawing.Point(6, 21);
        this.label1.Name = "label1";
        this.label1.Size = new System.Drawing.Size(369, 21);
        this.label1.TabIndex = 6;
        this.label1.Text = "Export document to the following Applications";
        // 
        // horizontalLine1
        // 
        this.horizontalLine1.Location = new System.Drawing.Point(10, 48);
        this.horizontalLine1.Name = "horizontalLine1";
        this.horizontalLine1.Size = new System.Drawing.Size(538, 2);
        this.horizontalLine1.TabIndex = 5;
        this.horizontalLine1.Text = "horizontalLine1";
        // 
        // ListExportLocations
        // 
        this.ListExportLocations.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
        this.columnHeader3,
        this.columnHeader2});
        this.ListExportLocations.Cursor = System.Windows.Forms.Cursors.Hand;
        this.ListExportLocations.FullRowSelect = true;
        this.ListExportLocations.GridLines = true;
        this.ListExportLocations.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
        this.ListExportLocations.HideSelection = false;
        this.ListExportLocations.Location = new System.Drawing.Point(13, 58);
        this.ListExportLocations.MultiSelect = false;
        this.ListExportLocations.Name = "ListExportLocations";
        this.ListExportLocations.Size = new System.Drawing.Size(681, 226);
        this.ListExportLocations.TabIndex = 10;
        this.ListExportLocations.UseCompatibleStateImageBehavior = false;
        this.ListExportLocations.View = System.Windows.Forms.View.Details;
        // 
        // columnHeader2
        // 
        this.columnHeader2.Text = "Path";
        this.columnHeader2.Width = 445;
        // 
        // columnHeader3
        // 
        this.columnHeader3.Text = "Application Title";
        this.columnHeader3.Width = 230;
        // 
        // ButtonCancel
        // 
        this.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        this.ButtonCancel.Location = new System.Drawing.Point(749, 308);
        this.ButtonCancel.Name = "ButtonCancel";
        this.ButtonCancel.Size = new System.Drawing.Size(126, 39);
        this.ButtonCancel.TabIndex = 12;
        this.ButtonCancel.Text = "Cancel";
        this.ButtonCancel.UseVisualStyleBackColor = true;
        this.ButtonCancel.Click += new System.EventHandler(this.ButtonCancel_Click);
        // 
        // ButtonExport
        // 
        this.ButtonExport.Location = new System.Drawing.Point(616, 308);
        this.ButtonExport.Name = "ButtonExport";
        this.ButtonExport.Size = new System.Drawing.Size(126, 39);
        this.ButtonExport.TabIndex = 11;
        this.ButtonExport.Text = "Export";
        this.ButtonExport.UseVisualStyleBackColor = true;
        this.ButtonExport.Click += new System.EventHandler(this.ButtonExport_Click);
        // 
        // ButtonAddApplication
        // 
        this.ButtonAddApplication.Location = new System.Drawing.Point(701, 58);
        this.ButtonAddApplication.Name = "ButtonAddApplication";
        this.ButtonAddApplication.Size = new System.Drawing.Size(174, 39);
        this.ButtonAddApplication.TabIndex = 13;
        this.ButtonAddApplication.Text = "Add Application";
        this.ButtonAddApplication.UseVisualStyleBackColor = true;
        this.ButtonAddApplication.Click += new System.EventHandler(this.ButtonAddApplication_Click);
        // 
        // CheckOpenApplications
        // 
        this.CheckOpenApplications.AutoSize = true;
        this.CheckOpenApplications.Checked = true;
        this.CheckOpenApplications.CheckState = System.Windows.Forms.CheckState.Checked;
        this.CheckOpenApplications.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
        this.CheckOpenApplications.Location = new System.Drawing.Point(13, 291);
        this.CheckOpenApplications.Name = "CheckOpenApplications";
        this.CheckOpenApplications.Size = new System.Drawing.Size(244, 19);
        this.CheckOpenApplications.TabIndex = 15;
        this.CheckOpenApplications.Text = "Open Applications after export completed";
        this.CheckOpenApplications.UseVisualStyleBackColor = true;
        // 
        // ButtonRemove
        // 
        this.ButtonRemove.Location = new System.Drawing.Point(702, 118);
        this.ButtonRemove.Name = "ButtonRemove";
        this.ButtonRemove.Size = new System.Drawing.Size(174, 39);
        this.ButtonRemove.TabIndex = 16;
        this.ButtonRemove.Text = "Remove";
        this.ButtonRemove.UseVisualStyleBackColor = true;
        this.ButtonRemove.Click += new System.EventHandler(this.ButtonRemove_Click);
        // 
        // ButtonClear
        // 
        this.ButtonClear.Location = new System.Drawing.Point(702, 160);
        this.ButtonClear.Name = "ButtonClear";
        this.ButtonClear.Size = new System.Drawing.Size(174, 39);
        this.ButtonClear.TabIndex = 17;
        this.ButtonClear.Text = "Clear";
        this.ButtonClear.UseVisualStyleBackColor = true;
        this.ButtonClear.Click += new System.EventHandler(this.ButtonClear_Click);
        // 
        // ExportDocumentDialog
        // 
        this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 15F);
        this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        this.ClientSize = new System.Drawing.Size(881, 363);
        this.Controls.Add(this.ButtonClear);
        this.Controls.Add(this.ButtonRemove);
        this.Controls.Add(this.CheckOpenApplications);
        this.Controls.Add(this.ButtonAddApplication);
        this.Controls.Add(this.ButtonCancel);
        this.Controls.Add(this.ButtonExport);
        this.Controls.Add(this.ListExportLocations);
        this.Controls.Add(this.label1);
        this.Controls.Add(this.horizontalLine1);
        this.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
        this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
        this.MaximizeBox = false;
        this.MinimizeBox = false;
        this.Name = "ExportDocumentDialog";
        this.ShowIcon = false;
        this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
        this.Style.MdiChild.IconHorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Center;
        this.Style.MdiChild.IconVerticalAlignment = System.Windows.Forms.VisualStyles.VerticalAlignment.Center;
        this.Text = "Export Report Document";
        this.ResumeLayout(false);
        this.PerformLayout();
    }
}
