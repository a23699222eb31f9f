/*
 * This dialog works like the text dialog, but it has three linked inputs: the preset list
 * cbFormat, the free format box tbFormat and a culture choice. UpdateFormat keeps tbFormat in step
 * with the preset and enables the box only for Custom. UpdatePreview formats the sample through a
 * newly built DocumentFieldFormat. A change of preset or culture mode runs both methods, and text
 * edits run only the preview. The culture list is filled before the stored format is applied, so a
 * stored culture can be selected in it.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using PELTENOR.Shared;
using PELTENOR.UI.WinForms.Infrastructure;
using Syncfusion.WinForms.Controls;

namespace PELTENOR.DocComposer.UI;

/// <summary>
/// Edits one time field's format, missing-value text and culture, as FormattingDateDialog does
/// for dates. Save sets FieldFormat and Cancel clears it.
/// </summary>
public class FormattingTimeDialog : SfForm, IFormattingDialog
{
    /// <summary>
    /// The formats of the cbFormat items in order; the last item, Custom, takes tbFormat.
    /// </summary>
    private static readonly string[] Formats = { "t", "T", "HH:mm", "HH:mm:ss", "hh:mm tt" };

    public DocumentFieldFormat? FieldFormat { get; private set; }

    static FormattingTimeDialog()
    {
        ModuleInitializer.Initialize();
    }

    public FormattingTimeDialog(string fieldName, DocumentFieldFormat? initialFieldFormat = null)
    {
        InitializeComponent();
        this.SetFormRuntimeStyle();

        lblFieldName.Text = lblFieldName.Text.ReplaceIgnoreCase("{FieldName}", fieldName);

        var cultures = CultureExtensions.GetCultureOptions();
        cbRegionalSettings.DisplayMember = nameof(CultureOption.DisplayName);
        cbRegionalSettings.ValueMember = nameof(CultureOption.Name);
        cbRegionalSettings.DataSource = cultures;
        // The machine's current culture is preselected when the list contains it, compared without
        // regard to case, so switching to a specific culture starts from the local one.
        var currentCulture = cultures.FirstOrDefault(culture => string.Equals(culture.Name, CultureInfo.CurrentCulture.Name, StringComparison.OrdinalIgnoreCase));
        if (currentCulture is not null)
        {
            cbRegionalSettings.SelectedValue = currentCulture.Name;
        }

        // A blank format is the short time "t"; a format not in the list opens as custom.
        var format = string.IsNullOrWhiteSpace(initialFieldFormat?.Format) ? "t" : initialFieldFormat.Format;
        // Example: a stored "HH:mm" is found at index 2 and selects that preset. A stored "mm:ss"
        // gives -1, so the last item, Custom (index 5), is selected and tbFormat keeps "mm:ss".
        var index = Array.IndexOf(Formats, format);
        // No handler is attached yet, so this text stays as set; the final UpdateFormat call
        // rewrites it only when a preset is selected, and then with the same string.
        tbFormat.Text = format;
        cbFormat.SelectedIndex = index >= 0 ? index : cbFormat.Items.Count - 1;
        tbMissingValue.Text = initialFieldFormat?.MissingValue ?? string.Empty;
        // A stored culture turns on the specific option. The two radio buttons share the form, so
        // checking this one unchecks rbUseLocalRegionalSettings.
        rbUseSpecificRegionalSettings.Checked = !string.IsNullOrWhiteSpace(initialFieldFormat?.RegionalSettings);
        if (rbUseSpecificRegionalSettings.Checked)
        {
            cbRegionalSettings.SelectedValue = initialFieldFormat.RegionalSettings;
        }

        cbFormat.SelectedIndexChanged += (s, e) => { UpdateFormat(); UpdatePreview(); };
        rbUseSpecificRegionalSettings.CheckedChanged += (s, e) => { UpdateFormat(); UpdatePreview(); };
        // cbRegionalSettings is a drop-down list, so its TextChanged event fires when the selected
        // culture changes.
        foreach (var control in new Control[] { cbRegionalSettings, tbSample, tbMissingValue, tbFormat })
        {
            control.TextChanged += (s, e) => UpdatePreview();
        }
        UpdateFormat();
        UpdatePreview();
    }

    private void UpdateFormat()
    {
        cbRegionalSettings.Enabled = rbUseSpecificRegionalSettings.Checked;
        // Only the last item, custom, makes the format box editable.
        tbFormat.Enabled = cbFormat.SelectedIndex == cbFormat.Items.Count - 1;
        if (!tbFormat.Enabled)
        {
            // Formats has no entry for the last item, Custom, and the check above excludes that
            // item, so the index falls within Formats.
            tbFormat.Text = Formats[cbFormat.SelectedIndex];
        }
    }

    private void UpdatePreview()
    {
        tbPreview.Text = BuildDocumentFieldFormat().FormatValue(tbSample.Text);
    }

    private DocumentFieldFormat BuildDocumentFieldFormat()
    {
        var documentFieldFormat = new DocumentFieldFormat { Type = DocumentFieldType.Time };
        // A blank custom format leaves Format unset instead of storing whitespace.
        if (!string.IsNullOrWhiteSpace(tbFormat.Text))
        {
            documentFieldFormat.Format = tbFormat.Text;
        }
        if (!string.IsNullOrWhiteSpace(tbMissingValue.Text))
        {
            documentFieldFormat.MissingValue = tbMissingValue.Text;
        }
        // The culture is stored only when the specific option is on and a culture is shown; with
        // local settings, RegionalSettings stays unset.
        if (rbUseSpecificRegionalSettings.Checked && !string.IsNullOrWhiteSpace(cbRegionalSettings.Text))
        {
            documentFieldFormat.RegionalSettings = cbRegionalSettings.SelectedValue as string;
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
        // Clearing FieldFormat means a cancelled dialog reports null, not a format built earlier.
        FieldFormat = null;
        DialogResult = DialogResult.Cancel;
        Close();
    }

    DialogResult IFormattingDialog.ShowDialog(IWin32Window owner)
    {
        return ShowDialog(owner);
    }

    #region Designer

    private System.ComponentModel.IContainer? components;
    private Label lblFieldName;
    private Label label1;
    private ComboBox cbFormat;
    private TextBox tbFormat;
    private Label label2;
    private TextBox tbMissingValue;
    private RadioButton rbUseLocalRegionalSettings;
    private RadioButton rbUseSpecificRegionalSettings;
    private ComboBox cbRegionalSettings;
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
        label1 = new Label { AutoSize = true, Location = new Point(12, 45), Text = "Time format" };
        cbFormat = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Location = new Point(130, 42), Size = new Size(200, 23), TabIndex = 0 };
        cbFormat.Items.AddRange(new object[] { "Short time", "Long time", "HH:mm", "HH:mm:ss", "hh:mm tt", "Custom" });
        tbFormat = new TextBox { Location = new Point(130, 71), Size = new Size(200, 23), TabIndex = 1 };
        label2 = new Label { AutoSize = true, Location = new Point(12, 103), Text = "Missing value" };
        tbMissingValue = new TextBox { Location = new Point(130, 100), Size = new Size(200, 23), TabIndex = 2 };
        rbUseLocalRegionalSettings = new RadioButton { AutoSize = true, Checked = true, Location = new Point(12, 135), TabIndex = 3, Text = "Use local regional settings" };
        rbUseSpecificRegionalSettings = new RadioButton { AutoSize = true, Location = new Point(12, 160), TabIndex = 4, Text = "Use" };
        cbRegionalSettings = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Location = new Point(130, 158), Size = new Size(200, 23), TabIndex = 5 };
        label3 = new Label { AutoSize = true, Location = new Point(12, 197), Text = "Sample" };
        tbSample = new TextBox { Location = new Point(130, 194), Size = new Size(200, 23), TabIndex = 6, Text = "14:35:20" };
        label4 = new Label { AutoSize = true, Location = new Point(12, 229), Text = "Preview" };
        tbPreview = new TextBox { Location = new Point(130, 226), Size = new Size(200, 23), ReadOnly = true, TabStop = false };
        btnSave = new Button { Location = new Point(134, 266), Size = new Size(95, 32), TabIndex = 7, Text = "Save", UseVisualStyleBackColor = true };
        btnSave.Click += btnSave_Click;
        btnCancel = new Button { Location = new Point(235, 266), Size = new Size(95, 32), TabIndex = 8, Text = "Cancel", UseVisualStyleBackColor = true };
        btnCancel.Click += btnCancel_Click;
        SuspendLayout();

        AcceptButton = btnSave;
        AutoScaleDimensions = new SizeF(7F, 15F);
        AutoScaleMode = AutoScaleMode.Font;
        CancelButton = btnCancel;
        ClientSize = new Size(344, 310);
        Controls.AddRange(new Control[] { lblFieldName, label1, cbFormat, tbFormat, label2, tbMissingValue, rbUseLocalRegionalSettings, rbUseSpecificRegionalSettings, cbRegionalSettings, label3, tbSample, label4, tbPreview, btnSave, btnCancel });
        Font = new Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point);
        FormBorderStyle = FormBorderStyle.FixedToolWindow;
        MaximizeBox = false;
        Name = "FormattingTimeDialog";
        ShowIcon = false;
        Text = "Time Format";
        ResumeLayout(false);
        PerformLayout();
    }

    #endregion
}
