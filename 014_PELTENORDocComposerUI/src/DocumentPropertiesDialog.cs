using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using PELTENOR.DocComposer.UI.Controls;
using PELTENOR.LegacyCOM.Interop.QWAccess60;
using PELTENOR.Logging;
using PELTENOR.UI.WinForms.Infrastructure;
using Syncfusion.WinForms.Controls;

namespace PELTENOR.DocComposer.UI;

/// <summary>
/// Edits the properties of a document: name, view, type and template, output, orientation and
/// default font. OK copies them into the given DocumentProperties only when they validate; invalid
/// entries are listed and the dialog stays open.
/// </summary>
public class DocumentPropertiesDialog : SfForm
{
    private static readonly QWLogger _logger = new(typeof(DocumentPropertiesDialog));
    private static readonly QWDocumentOutputTypes[] OutputTypes = { QWDocumentOutputTypes.Word, QWDocumentOutputTypes.Pdf };
    private readonly DocumentProperties _properties;

    static DocumentPropertiesDialog()
    {
        ModuleInitializer.Initialize();
    }

    public DocumentPropertiesDialog(DocumentProperties properties)
    {
        InitializeComponent();
        this.SetFormRuntimeStyle();

        _properties = properties ?? throw new ArgumentNullException(nameof(properties));

        LoadViewNames();
        TextDocumentName.Text = properties.DocumentName;
        ComboView.Text = properties.ViewName;
        RadioWord.Checked = properties.DocumentType == QWDocumentTypes.Word;
        RadioComposer.Checked = !RadioWord.Checked;
        TextTemplatePath.Text = properties.TemplateDocumentPath;
        TextOutputPath.Text = properties.DocumentDefaultOutputPath;
        ComboOutputType.SelectedIndex = Array.IndexOf(OutputTypes, properties.DefaultOutputType);
        ComboOrientation.SelectedIndex = (int)properties.Orientation;
        CheckMacros.Checked = properties.MacrosEnabled;
        if (properties.DefaultFont != null)
        {
            CtrlFontSelector.SelectedFont = properties.DefaultFont.ToFont();
        }
        UpdateTemplateEnabledState();
    }

    /// <summary>
    /// The view list is only a help; a file that cannot be read leaves it empty and the name can
    /// still be typed.
    /// </summary>
    private void LoadViewNames()
    {
        try
        {
            if (!File.Exists(_properties.ApplicationFileName))
                return;

            using var connection = new ConnectionWrapper();
            connection.OpenFileReadOnly(_properties.ApplicationFileName);
            ComboView.Items.AddRange(connection.GetApplicationViewNames());
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "[{name}], Error reading the application's views", nameof(LoadViewNames));
        }
    }

    private void UpdateTemplateEnabledState()
    {
        TextTemplatePath.Enabled = ButtonTemplate.Enabled = CheckMacros.Enabled = RadioWord.Checked;
    }

    private void ApplyTo(DocumentProperties target)
    {
        target.ApplicationFileName = _properties.ApplicationFileName;
        target.DocumentName = TextDocumentName.Text.Trim();
        target.ViewName = ComboView.Text.Trim();
        target.DocumentType = RadioWord.Checked ? QWDocumentTypes.Word : QWDocumentTypes.Composer;
        target.TemplateDocumentPath = TextTemplatePath.Text.Trim();
        target.DocumentDefaultOutputPath = TextOutputPath.Text.Trim();
        target.DefaultOutputType = OutputTypes[Math.Max(0, ComboOutputType.SelectedIndex)];
        target.Orientation = (QWDocumentOrientation)Math.Max(0, ComboOrientation.SelectedIndex);
        target.MacrosEnabled = RadioWord.Checked && CheckMacros.Checked;
        target.DefaultFont = new QWFont().FromFont(CtrlFontSelector.SelectedFont);
    }

    private void ButtonOk_Click(object sender, EventArgs e)
    {
        // The entries are checked on a copy, so the caller's properties change only when they
        // are valid.
        var candidate = new DocumentProperties();
        ApplyTo(candidate);
        var validationResult = candidate.Validate();
        if (!validationResult.IsValid)
        {
            validationResult.ShowValidationErrors();
            return;
        }

        ApplyTo(_properties);
        DialogResult = DialogResult.OK;
        Close();
    }

    private void ButtonTemplate_Click(object sender, EventArgs e)
    {
        using var dialog = new OpenFileDialog
        {
            Filter = "Word Documents (*.docx;*.docm;*.dotx;*.dotm)|*.docx;*.docm;*.dotx;*.dotm",
            Title = "Select Word Template",
            InitialDirectory = Path.GetDirectoryName(_properties.ApplicationFileName) ?? string.Empty
        };
        if (dialog.ShowDialog(this) == DialogResult.OK)
            TextTemplatePath.Text = dialog.FileName;
    }

    private void ButtonOutputPath_Click(object sender, EventArgs e)
    {
        using var dialog = new FolderBrowserDialog { SelectedPath = TextOutputPath.Text };
        if (dialog.ShowDialog(this) == DialogResult.OK)
            TextOutputPath.Text = dialog.SelectedPath;
    }

    #region Designer

    private System.ComponentModel.IContainer components;
    private TextBox TextDocumentName;
    private ComboBox ComboView;
    private RadioButton RadioComposer;
    private RadioButton RadioWord;
    private TextBox TextTemplatePath;
    private Button ButtonTemplate;
    private CheckBox CheckMacros;
    private TextBox TextOutputPath;
    private Button ButtonOutputPath;
    private ComboBox ComboOutputType;
    private ComboBox ComboOrientation;
    private FontSelector CtrlFontSelector;
    private Button ButtonOk;
    private Button ButtonCancel;

    protected override void Dispose(bool disposing)
    {
        if (disposing && components != null)
        {
            components.Dispose();
        }

        base.Dispose(disposing);
    }

    private static Label NewLabel(string text, int y) => new Label { AutoSize = true, Location = new Point(12, y + 3), Text = text };

    private void InitializeComponent()
    {
        TextDocumentName = new TextBox { Location = new Point(150, 12), Size = new Size(320, 23), TabIndex = 0, Name = "TextDocumentName" };
        ComboView = new ComboBox { Location = new Point(150, 44), Size = new Size(320, 23), TabIndex = 1, Name = "ComboView" };
        RadioComposer = new RadioButton { AutoSize = true, Location = new Point(150, 78), TabIndex = 2, Text = "Composer document" };
        RadioWord = new RadioButton { AutoSize = true, Location = new Point(310, 78), TabIndex = 3, Text = "Word template" };
        RadioWord.CheckedChanged += (s, e) => UpdateTemplateEnabledState();
        TextTemplatePath = new TextBox { Location = new Point(150, 108), Size = new Size(284, 23), TabIndex = 4 };
        ButtonTemplate = new Button { Location = new Point(440, 107), Size = new Size(30, 25), TabIndex = 5, Text = "..." };
        ButtonTemplate.Click += ButtonTemplate_Click;
        CheckMacros = new CheckBox { AutoSize = true, Location = new Point(150, 138), TabIndex = 6, Text = "Macros enabled" };
        TextOutputPath = new TextBox { Location = new Point(150, 168), Size = new Size(284, 23), TabIndex = 7 };
        ButtonOutputPath = new Button { Location = new Point(440, 167), Size = new Size(30, 25), TabIndex = 8, Text = "..." };
        ButtonOutputPath.Click += ButtonOutputPath_Click;
        ComboOutputType = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Location = new Point(150, 200), Size = new Size(150, 23), TabIndex = 9 };
        ComboOutputType.Items.AddRange(new object[] { "Word", "PDF" });
        ComboOrientation = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Location = new Point(150, 232), Size = new Size(150, 23), TabIndex = 10 };
        ComboOrientation.Items.AddRange(new object[] { "Portrait", "Landscape" });
        CtrlFontSelector = new FontSelector { Location = new Point(150, 264), Size = new Size(320, 60), TabIndex = 11 };
        ButtonOk = new Button { Location = new Point(274, 340), Size = new Size(95, 32), TabIndex = 12, Text = "OK", Name = "ButtonOk", UseVisualStyleBackColor = true };
        ButtonOk.Click += ButtonOk_Click;
        ButtonCancel = new Button { DialogResult = DialogResult.Cancel, Location = new Point(375, 340), Size = new Size(95, 32), TabIndex = 13, Text = "Cancel", UseVisualStyleBackColor = true };
        SuspendLayout();

        AcceptButton = ButtonOk;
        AutoScaleDimensions = new SizeF(7F, 15F);
        AutoScaleMode = AutoScaleMode.Font;
        CancelButton = ButtonCancel;
        ClientSize = new Size(484, 384);
        Controls.AddRange(new Control[]
        {
            NewLabel("Document name", 12), TextDocumentName, NewLabel("View", 44), ComboView,
            NewLabel("Document type", 76), RadioComposer, RadioWord, NewLabel("Word template", 108), TextTemplatePath, ButtonTemplate, CheckMacros,
            NewLabel("Default output folder", 168), TextOutputPath, ButtonOutputPath, NewLabel("Default output type", 200), ComboOutputType,
            NewLabel("Orientation", 232), ComboOrientation, NewLabel("Default font", 264), CtrlFontSelector, ButtonOk, ButtonCancel
        });
        Font = new Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point);
        FormBorderStyle = FormBorderStyle.FixedToolWindow;
        Name = "DocumentPropertiesDialog";
        ShowIcon = false;
        StartPosition = FormStartPosition.CenterParent;
        Text = "Document Properties";
        ResumeLayout(false);
        PerformLayout();
    }

    #endregion
}
