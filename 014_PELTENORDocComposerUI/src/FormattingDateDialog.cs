/*
 * Edits the date format of one document field: a preset or custom pattern, text for a missing
 * value, and either the local or a chosen culture. Every edit rebuilds a DocumentFieldFormat and
 * shows a preview from the sample text, using the same builder that Save uses. The culture list is
 * loaded before the initial format is applied so a saved culture can be selected, and the handlers
 * are attached first so that setting the controls updates the preview. Save stores the built
 * format in FieldFormat; Cancel sets it to null.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using PELTENOR.Shared;
using PELTENOR.UI.WinForms.Infrastructure;
using Syncfusion.WinForms.Controls;

namespace PELTENOR.DocComposer.UI;

public class FormattingDateDialog : SfForm, IFormattingDialog
{
	public DocumentFieldFormat? FieldFormat { get; private set; }

	static FormattingDateDialog()
	{
		ModuleInitializer.Initialize();
	}

	public FormattingDateDialog(string fieldName, DocumentFieldFormat? initialFieldFormat = null)
	{
		InitializeComponent();
		this.SetFormRuntimeStyle();

		// Replaces the {FieldName} placeholder in the label text, ignoring case.
		lblFieldName.Text = lblFieldName.Text.ReplaceIgnoreCase("{FieldName}", fieldName);
		InitializeRegionalSettings();

		cbFormat.SelectedIndexChanged += Format_SelectedIndexChanged;
		cbRegionalSettings.SelectedIndexChanged += FormattingSettingChanged;
		rbUseLocalRegionalSettings.CheckedChanged += RegionalSettings_CheckedChanged;
		rbUseSpecificRegionalSettings.CheckedChanged += RegionalSettings_CheckedChanged;
		tbSample.TextChanged += FormattingSettingChanged;
		tbMissingValue.TextChanged += FormattingSettingChanged;
		tbFormat.TextChanged += FormattingSettingChanged;

		InitializeFieldFormat(initialFieldFormat);
		UpdateFormat();
		UpdatePreview();
	}

	private void InitializeFieldFormat(DocumentFieldFormat? initialFieldFormat)
	{
		var format = initialFieldFormat?.Format;
		// Entries 0 to 8 of this array line up with the first nine combo items; a saved pattern is
		// matched exactly, so "yyyy-MM-dd" selects item 2 while "dd.MM.yyyy" gives -1.
		var metaFormatIndex = Array.FindIndex(new[] { "d", "D", "yyyy-MM-dd", "MM-dd-yyyy", "MM/dd/yyyy", "dd-MM-yyyy", "dd/MM/yyyy", "dd MMM yyyy", "MMMM d, yyyy" }, item => string.Equals(item, format, StringComparison.Ordinal));
		if (string.IsNullOrWhiteSpace(format))
		{
			// A blank or missing format selects the short date preset.
			metaFormatIndex = 0;
		}

		// The text is set before the index because selecting a preset overwrites it, while the
		// last (custom) item keeps it: -1 maps to Count - 1, which is 9 with ten items.
		tbFormat.Text = format ?? string.Empty;
		cbFormat.SelectedIndex = metaFormatIndex >= 0 ? metaFormatIndex : cbFormat.Items.Count - 1;
		tbMissingValue.Text = initialFieldFormat?.MissingValue ?? string.Empty;
		// A blank culture name means local settings; any other value selects the specific option
		// and that culture.
		rbUseLocalRegionalSettings.Checked = string.IsNullOrWhiteSpace(initialFieldFormat?.RegionalSettings);
		rbUseSpecificRegionalSettings.Checked = !rbUseLocalRegionalSettings.Checked;
		if (!string.IsNullOrWhiteSpace(initialFieldFormat?.RegionalSettings))
		{
			cbRegionalSettings.SelectedValue = initialFieldFormat.RegionalSettings;
		}

		UpdateRegionalSettingsEnabledState();
	}

	private void InitializeRegionalSettings()
	{
		var cultures = CultureExtensions.GetCultureOptions();
		cbRegionalSettings.DisplayMember = nameof(CultureOption.DisplayName);
		cbRegionalSettings.ValueMember = nameof(CultureOption.Name);
		cbRegionalSettings.DataSource = cultures;

		// The current culture is matched by name ignoring case; if none matches, the list keeps
		// its default selection.
		var currentCulture = cultures.FirstOrDefault(culture => string.Equals(culture.Name, CultureInfo.CurrentCulture.Name, StringComparison.OrdinalIgnoreCase));
		if (currentCulture is not null)
		{
			cbRegionalSettings.SelectedValue = currentCulture.Name;
		}
	}

	private void Format_SelectedIndexChanged(object? sender, EventArgs e)
	{
		UpdateFormat();
		UpdatePreview();
	}

	private void FormattingSettingChanged(object? sender, EventArgs e)
	{
		UpdatePreview();
	}

	private void RegionalSettings_CheckedChanged(object? sender, EventArgs e)
	{
		UpdateRegionalSettingsEnabledState();
		UpdatePreview();
	}

	private void UpdateRegionalSettingsEnabledState()
	{
		cbRegionalSettings.Enabled = rbUseSpecificRegionalSettings.Checked;
	}

	private void UpdateFormat()
	{
		// Only the last item allows a custom pattern; any preset fills the box with its pattern
		// and locks it.
		tbFormat.Enabled = (cbFormat.SelectedIndex == cbFormat.Items.Count - 1);
		if (!tbFormat.Enabled)
		{
			tbFormat.Text = GetSelectedFormat();
		}
	}

	private string GetSelectedFormat()
	{
		switch (cbFormat.SelectedIndex)
		{
			case 0:
				return "d"; // Short date format
			
			case 1:
				return "D"; // Long date format

			default:
				// Items 2 up to the one before last return their own trimmed text, so those item
				// texts must equal the patterns in InitializeFieldFormat for a saved preset to be
				// reselected.
				return (cbFormat.SelectedIndex < cbFormat.Items.Count - 1) ? cbFormat.Text.Trim() : tbFormat.Text;
		}
	}

	private void UpdatePreview()
	{
		var documentFieldFormat = BuildDocumentFieldFormat();
		tbPreview.Text = documentFieldFormat.FormatValue(tbSample.Text);
	}

	private DocumentFieldFormat BuildDocumentFieldFormat()
	{
		// The type is always Date; blank boxes leave Format and MissingValue unset rather than
		// empty.
		var documentFieldFormat = new DocumentFieldFormat { Type = DocumentFieldType.Date };

		if (!string.IsNullOrWhiteSpace(tbFormat.Text))
		{
			documentFieldFormat.Format = tbFormat.Text;
		}

		if (!string.IsNullOrWhiteSpace(tbMissingValue.Text))
		{
			documentFieldFormat.MissingValue = tbMissingValue.Text;
		}

		// Persist the selected regional setting as its culture name (e.g. "en-US", "fr-CA")
		if (rbUseSpecificRegionalSettings.Checked)
		{
			if (!string.IsNullOrWhiteSpace(cbRegionalSettings.Text))
			{
				// SelectedValue is the culture's Name through ValueMember, and nothing is stored
				// when local settings are chosen.
				documentFieldFormat.RegionalSettings = cbRegionalSettings.SelectedValue as string;
			}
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
		FieldFormat = null;
		DialogResult = DialogResult.Cancel;
		Close();
	}

	protected override void Dispose(bool disposing)
	{
		if (disposing && (components is not null))
		{
			components.Dispose();
		}
		base.Dispose(disposing);
	}
	private IContainer? components = null;
	private Button btnCancel;
	private GroupBox groupBox1;
	private TextBox tbPreview;
	private TextBox tbSample;
	private Label label5;
	private GroupBox gbValueFormat;
	private TableLayoutPanel tableLayoutPanel1;
	private Label label3;
	private ComboBox cbFormat;
	private Label label1;
	private Label lblFieldName;
	private Button btnSave;
	private FlowLayoutPanel fpDecimal;
	private TextBox tbFormat;
	private Label lblLeadingZerosPreview;
	private Label label4;
	private GroupBox groupBox2;
	private ComboBox cbRegionalSettings;
	private RadioButton rbUseSpecificRegionalSettings;
	private RadioButton rbUseLocalRegionalSettings;
	private FlowLayoutPanel flowLayoutPanel1;
	private TextBox tbMissingValue;
	private Label label6;

    /// <summary>
    /// Forwards the interface call to the form's own modal ShowDialog.
    /// </summary>
    DialogResult IFormattingDialog.ShowDialog(IWin32Window owner)
    {
        return ShowDialog(owner);
    }

    private void InitializeComponent()
    {
	    ComponentResourceManager resources = new ComponentResourceManager(typeof(FormattingDateDialog));
	    btnCancel = new Button();
	    groupBox1 = new GroupBox();
	    label4 = new Label();
	    tbPreview = new TextBox();
	    tbSample = new TextBox();
	    label5 = new Label();
	    gbValueFormat = new GroupBox();
	    tableLayoutPanel1 = new TableLayoutPanel();
	    label3 = new Label();
	    cbFormat = new ComboBox();
	    label1 = new Label();
	    fpDecimal = new FlowLayoutPanel();
	    tbFormat = new TextBox();
	    lblLeadingZerosPreview = new Label();
	    flowLayoutPanel1 = new FlowLayoutPanel();
	    tbMissingValue = new TextBox();
	    label6 = new Label();
	    lblFieldName = new Label();
	    btnSave = new Button();
	    groupBox2 = new GroupBox();
	    cbRegionalSettings = new ComboBox();
	    rbUseSpecificRegionalSettings = new RadioButton();
	    rbUseLocalRegionalSettings = new RadioButton();
	    groupBox1.SuspendLayout();
	    gbValueFormat.SuspendLayout();
	    tableLayoutPanel1.SuspendLayout();
	    fpDecimal.SuspendLayout();
	    flowLayoutPanel1.SuspendLayout();
	    groupBox2.SuspendLayout();
	    SuspendLayout();
	    // 
	    // btnCancel
	    // 
	    resources.ApplyResources(btnCancel, "btnCancel");
	    btnCancel.Name = "btnCancel";
	    btnCancel.UseVisualStyleBackColor = true;
	    btnCancel.Click += btnCancel_Click;
	    // 
	    // groupBox1
	    // 
	    groupBox1.Controls.Add(label4);
	    groupBox1.Controls.Add(tbPreview);
	    groupBox1.Controls.Add(tbSample);
	    groupBox1.Controls.Add(label5);
	    resources.ApplyResources(groupBox1, "groupBox1");
	    groupBox1.Name = "groupBox1";
	    groupBox1.TabStop = false;
	    // 
	    // label4
	    // 
	    resources.ApplyResources(label4, "label4");
	    label4.Name = "label4";
	    // 
	    // tbPreview
	    // 
	    resources.ApplyResources(tbPreview, "tbPreview");
	    tbPreview.Name = "tbPreview";
	    // 
	    // tbSample
	    // 
	    resources.ApplyResources(tbSample, "tbSample");
	    tbSample.Name = "tbSample";
	    // 
	    // label5
	    // 
	    resources.ApplyResources(label5, "label5");
	    label5.Name = "label5";
	    // 
	    // gbValueFormat
	    // 
	    gbValueFormat.Controls.Add(tableLayoutPanel1);
	    resources.ApplyResources(gbValueFormat, "gbValueFormat");
	    gbValueFormat.Name = "gbValueFormat";
	    gbValueFormat.TabStop = false;
	    // 
	    // tableLayoutPanel1
	    // 
	    resources.ApplyResources(tableLayoutPanel1, "tableLayoutPanel1");
	    tableLayoutPanel1.Controls.Add(label3, 0, 0);
	    tableLayoutPanel1.Controls.Add(cbFormat, 1, 0);
	    tableLayoutPanel1.Controls.Add(label1, 0, 2);
	    tableLayoutPanel1.Controls.Add(fpDecimal, 1, 1);
	    tableLayoutPanel1.Controls.Add(flowLayoutPanel1, 1, 2);
	    tableLayoutPanel1.Name = "tableLayoutPanel1";
	    // 
	    // label3
	    // 
	    resources.ApplyResources(label3, "label3");
	    label3.Name = "label3";
	    // 
	    // cbFormat
	    // 
	    cbFormat.DropDownStyle = ComboBoxStyle.DropDownList;
	    cbFormat.FormattingEnabled = true;
	    cbFormat.Items.AddRange(new object[] { resources.GetString("cbFormat.Items"), resources.GetString("cbFormat.Items1"), resources.GetString("cbFormat.Items2"), resources.GetString("cbFormat.Items3"), resources.GetString("cbFormat.Items4"), resources.GetString("cbFormat.Items5"), resources.GetString("cbFormat.Items6"), resources.GetString("cbFormat.Items7"), resources.GetString("cbFormat.Items8"), resources.GetString("cbFormat.Items9") });
	    resources.ApplyResources(cbFormat, "cbFormat");
	    cbFormat.Name = "cbFormat";
	    // 
	    // label1
	    // 
	    resources.ApplyResources(label1, "label1");
	    label1.Name = "label1";
	    // 
	    // fpDecimal
	    // 
	    resources.ApplyResources(fpDecimal, "fpDecimal");
	    fpDecimal.Controls.Add(tbFormat);
	    fpDecimal.Controls.Add(lblLeadingZerosPreview);
	    fpDecimal.Name = "fpDecimal";
	    // 
	    // tbFormat
	    // 
	    resources.ApplyResources(tbFormat, "tbFormat");
	    tbFormat.Name = "tbFormat";
	    // 
	    // lblLeadingZerosPreview
	    // 
	    resources.ApplyResources(lblLeadingZerosPreview, "lblLeadingZerosPreview");
	    lblLeadingZerosPreview.ForeColor = Color.DimGray;
	    lblLeadingZerosPreview.Name = "lblLeadingZerosPreview";
	    // 
	    // flowLayoutPanel1
	    // 
	    flowLayoutPanel1.Controls.Add(tbMissingValue);
	    flowLayoutPanel1.Controls.Add(label6);
	    resources.ApplyResources(flowLayoutPanel1, "flowLayoutPanel1");
	    flowLayoutPanel1.Name = "flowLayoutPanel1";
	    // 
	    // tbMissingValue
	    // 
	    resources.ApplyResources(tbMissingValue, "tbMissingValue");
	    tbMissingValue.Name = "tbMissingValue";
	    // 
	    // label6
	    // 
	    resources.ApplyResources(label6, "label6");
	    label6.ForeColor = Color.DimGray;
	    label6.Name = "label6";
	    // 
	    // lblFieldName
	    // 
	    resources.ApplyResources(lblFieldName, "lblFieldName");
	    lblFieldName.Name = "lblFieldName";
	    // 
	    // btnSave
	    // 
	    resources.ApplyResources(btnSave, "btnSave");
	    btnSave.Name = "btnSave";
	    btnSave.UseVisualStyleBackColor = true;
	    btnSave.Click += btnSave_Click;
	    // 
	    // groupBox2
	    // 
	    groupBox2.Controls.Add(cbRegionalSettings);
	    groupBox2.Controls.Add(rbUseSpecificRegionalSettings);
	    groupBox2.Controls.Add(rbUseLocalRegionalSettings);
	    resources.ApplyResources(groupBox2, "groupBox2");
	    groupBox2.Name = "groupBox2";
	    groupBox2.TabStop = false;
	    // 
	    // cbRegionalSettings
	    // 
	    cbRegionalSettings.AutoCompleteMode = AutoCompleteMode.SuggestAppend;
	    cbRegionalSettings.AutoCompleteSource = AutoCompleteSource.ListItems;
	    cbRegionalSettings.DropDownStyle = ComboBoxStyle.DropDownList;
	    cbRegionalSettings.FormattingEnabled = true;
	    resources.ApplyResources(cbRegionalSettings, "cbRegionalSettings");
	    cbRegionalSettings.Name = "cbRegionalSettings";
	    // 
	    // rbUseSpecificRegionalSettings
	    // 
	    resources.ApplyResources(rbUseSpecificRegionalSettings, "rbUseSpecificRegionalSettings");
	    rbUseSpecificRegionalSettings.Name = "rbUseSpecificRegionalSettings";
	    rbUseSpecificRegionalSettings.TabStop = true;
	    rbUseSpecificRegionalSettings.UseVisualStyleBackColor = true;
	    // 
	    // rbUseLocalRegionalSettings
	    // 
	    resources.ApplyResources(rbUseLocalRegionalSettings, "rbUseLocalRegionalSettings");
	    rbUseLocalRegionalSettings.Name = "rbUseLocalRegionalSettings";
	    rbUseLocalRegionalSettings.TabStop = true;
	    rbUseLocalRegionalSettings.UseVisualStyleBackColor = true;
	    // 
	    // FormattingDateDialog
	    // 
	    AcceptButton = btnSave;
	    resources.ApplyResources(this, "$this");
	    AutoScaleMode = AutoScaleMode.Font;
	    CancelButton = btnCancel;
	    Controls.Add(groupBox2);
	    Controls.Add(btnCancel);
	    Controls.Add(groupBox1);
	    Controls.Add(gbValueFormat);
	    Controls.Add(lblFieldName);
	    Controls.Add(btnSave);
	    FormBorderStyle = FormBorderStyle.FixedToolWindow;
	    MaximizeBox = false;
	    Name = "FormattingDateDialog";
	    ShowIcon = false;
	    Style.MdiChild.IconHorizontalAlignment = HorizontalAlignment.Center;
	    Style.MdiChild.IconVerticalAlignment = System.Windows.Forms.VisualStyles.VerticalAlignment.Center;
	    groupBox1.ResumeLayout(false);
	    groupBox1.PerformLayout();
	    gbValueFormat.ResumeLayout(false);
	    tableLayoutPanel1.ResumeLayout(false);
	    tableLayoutPanel1.PerformLayout();
	    fpDecimal.ResumeLayout(false);
	    fpDecimal.PerformLayout();
	    flowLayoutPanel1.ResumeLayout(false);
	    flowLayoutPanel1.PerformLayout();
	    groupBox2.ResumeLayout(false);
	    groupBox2.PerformLayout();
	    ResumeLayout(false);
	    PerformLayout();

    }
}
