/*
 * The dialog keeps its choices only in its controls and builds a DocumentFieldFormat from them
 * whenever one is needed. Each change of case, missing value or sample calls UpdatePreview, which
 * builds a format and runs the sample text through its FormatValue. Save stores a newly built
 * format in FieldFormat before closing with OK. The explicit IFormattingDialog.ShowDialog lets
 * callers open any formatting dialog through that interface.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using PELTENOR.Shared;
using PELTENOR.UI.WinForms.Infrastructure;
using Syncfusion.WinForms.Controls;

namespace PELTENOR.DocComposer.UI;

/// <summary>
/// Edits one text field's case (as entered, upper or lower) and missing-value text. Save sets
/// FieldFormat and Cancel clears it.
/// </summary>
public class FormattingTextDialog : SfForm, IFormattingDialog
{
    public DocumentFieldFormat? FieldFormat { get; private set; }

    static FormattingTextDialog()
    {
        ModuleInitializer.Initialize();
    }

    public FormattingTextDialog(string fieldName, DocumentFieldFormat? initialFieldFormat = null)
    {
        InitializeComponent();
        this.SetFormRuntimeStyle();

        // The placeholder is matched regardless of case, and the label text it edits is set in
        // InitializeComponent.
        lblFieldName.Text = lblFieldName.Text.ReplaceIgnoreCase("{FieldName}", fieldName);

        // The order must match the cbFormat items: 0 as entered, 1 upper case, 2 lower case.
        cbFormat.SelectedIndex = initialFieldFormat?.FormatType switch
        {
            DocumentFieldFormatType.Uppercase => 1,
            DocumentFieldFormatType.Lowercase => 2,
            _ => 0
        };
        tbMissingValue.Text = initialFieldFormat?.MissingValue ?? string.Empty;

        // Handlers are attached only after the initial values are set, so loading those values
        // does not run the preview; the explicit UpdatePreview call below draws it once.
        cbFormat.SelectedIndexChanged += FormattingSettingChanged;
        tbMissingValue.TextChanged += FormattingSettingChanged;
        tbSample.TextChanged += FormattingSettingChanged;
        UpdatePreview();
    }

    private void FormattingSettingChanged(object? sender, EventArgs e)
    {
        UpdatePreview();
    }

    private void UpdatePreview()
    {
        tbPreview.Text = BuildDocumentFieldFormat().FormatValue(tbSample.Text);
    }

    private DocumentFieldFormat BuildDocumentFieldFormat()
    {
        var documentFieldFormat = new DocumentFieldFormat
        {
            Type = DocumentFieldType.Text,
            FormatType = cbFormat.SelectedIndex switch
            {
                1 => DocumentFieldFormatType.Uppercase,
                2 => DocumentFieldFormatType.Lowercase,
                _ => DocumentFieldFormatType.OriginalText
            }
        };

        // A blank or whitespace-only entry leaves MissingValue unset instead of storing spaces.
        if (!string.IsNullOrWhiteSpace(tbMissingValue.Text))
        {
            documentFieldFormat.MissingValue = tbMissingValue.Text;
        }

        return documentFieldFormat;
    }

    private void btnSave_Click(object? sender, EventArgs e)
    {
        FieldFormat = BuildDocumentFieldFormat();
        DialogResult = DialogResult.OK;
        Close();
    }

    private void btnCancel_Click(object? sender, EventArgs e)
    {
        // Clearing FieldFormat means a caller that reads it after a cancelled dialog gets null,
        // not an earlier value.
        FieldFormat = null;
        DialogResult = DialogResult.Cancel;
        Close();
    }

    /// <summary>
    /// This forwards to Form.ShowDialog(owner), so the dialog opens modal over the owner window.
    /// </summary>
    DialogResult IFormattingDialog.ShowDialog(IWin32Window owner)
    {
        return ShowDialog(owner);
    }

    #region Designer

    private System.ComponentModel.IContainer? components;
    private Label lblFieldName;
    private Label label1;
    private ComboBox cbFormat;
    private Label label2;
    private TextBox tbMissingValue;
    private Label label3;
    private TextBox tbSample;
    private Label label4;
    private TextBox tbPreview;
    private Button btnSave;
    private Button btnCancel;

    protected override void Dispose(bool disposing)
    {
        if (disposing && components is not null)
        {
            components.Dispose();
        }
        base.Dispose(disposing);
    }

    private void InitializeComponent()
    {
        lblFieldName = new Label { AutoSize = true, Location = new Point(12, 12), Font = new Font("Segoe UI", 9F, FontStyle.Bold), Text = "Format of {FieldName}" };
        label1 = new Label { AutoSize = true, Location = new Point(12, 45), Text = "Text case" };
        cbFormat = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Location = new Point(130, 42), Size = new Size(200, 23), TabIndex = 0 };
        cbFormat.Items.AddRange(new object[] { "As entered", "UPPER CASE", "lower case" });
        label2 = new Label { AutoSize = true, Location = new Point(12, 77), Text = "Missing value" };
        tbMissingValue = new TextBox { Location = new Point(130, 74), Size = new Size(200, 23), TabIndex = 1 };
        label3 = new Label { AutoSize = true, Location = new Point(12, 115), Text = "Sample" };
        tbSample = new TextBox { Location = new Point(130, 112), Size = new Size(200, 23), TabIndex = 2, Text = "Sample Text" };
        label4 = new Label { AutoSize = true, Location = new Point(12, 147), Text = "Preview" };
        tbPreview = new TextBox { Location = new Point(130, 144), Size = new Size(200, 23), ReadOnly = true, TabStop = false };
        btnSave = new Button { Location = new Point(134, 186), Size = new Size(95, 32), TabIndex = 3, Text = "Save", UseVisualStyleBackColor = true };
        btnSave.Click += btnSave_Click;
        btnCancel = new Button { Location = new Point(235, 186), Size = new Size(95, 32), TabIndex = 4, Text = "Cancel", UseVisualStyleBackColor = true };
        btnCancel.Click += btnCancel_Click;
        SuspendLayout();

        AcceptButton = btnSave;
        AutoScaleDimensions = new SizeF(7F, 15F);
        AutoScaleMode = AutoScaleMode.Font;
        CancelButton = btnCancel;
        ClientSize = new Size(344, 230);
        Controls.AddRange(new Control[] { lblFieldName, label1, cbFormat, label2, tbMissingValue, label3, tbSample, label4, tbPreview, btnSave, btnCancel });
        Font = new Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point);
        FormBorderStyle = FormBorderStyle.FixedToolWindow;
        MaximizeBox = false;
        Name = "FormattingTextDialog";
        ShowIcon = false;
        Text = "Text Format";
        ResumeLayout(false);
        PerformLayout();
    }

    #endregion
}
