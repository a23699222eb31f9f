/*
 * Lets the user choose a value format (general, number, currency or percentage), decimal places,
 * separator or leading-zero options, a missing-value text and a culture, and shows a live preview
 * of a sample value. The constructor builds the controls, stores the original label text, fills
 * the culture list, attaches handlers and then loads the initial format. Each change to a control
 * rebuilds a DocumentFieldFormat and formats the sample text into the preview box. Save stores
 * that format in FieldFormat and closes with OK, while Cancel clears it and closes.
 */
using PELTENOR.DocComposer;
using PELTENOR.Logging;
using PELTENOR.Shared;
using PELTENOR.UI.WinForms.Infrastructure;
using System;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI
{
    public partial class FormattingNumericDialog : Syncfusion.WinForms.Controls.SfForm, IFormattingDialog
    {
        /// <summary>
        /// Keeps the label's designer text so UpdateDecimalPlacesLabel can restore it after the
        /// Number format has replaced it.
        /// </summary>
        private readonly string _decimalPlacesLabelText;

        /// <summary>
        /// Save sets this to the format built from the controls, and Cancel sets it to null.
        /// </summary>
        public DocumentFieldFormat FieldFormat { get; private set; }

        static FormattingNumericDialog()
        {
            ModuleInitializer.Initialize();
        }

        public FormattingNumericDialog(string fieldName, DocumentFieldFormat? initialFieldFormat = null)
        {
            InitializeComponent();

            // This is read right after InitializeComponent, before any handler can change the
            // label.
            _decimalPlacesLabelText = lblDecimalPlaces.Text;

            ModuleInitializer.SetFormRuntimeStyle(this);

            lblFieldName.Text = lblFieldName.Text.ReplaceIgnoreCase("{FieldName}", fieldName);

            // InitializeFieldFormat clamps incoming decimals to this range, so a stored Decimals
            // of 20 is shown as 15.
            nudDecimalPlaces.Maximum = 15;

            // This runs before the handlers are attached, so selection changes caused by data
            // binding do not reach UpdatePreview.
            InitializeRegionalSettings();

            cbFormat.SelectedIndexChanged += Format_SelectedIndexChanged;
            cbRegionalSettings.SelectedIndexChanged += FormattingSettingChanged;
            rbUseLocalRegionalSettings.CheckedChanged += RegionalSettings_CheckedChanged;
            rbUseSpecificRegionalSettings.CheckedChanged += RegionalSettings_CheckedChanged;
            nudDecimalPlaces.ValueChanged += FormattingSettingChanged;
            cbThousands.CheckedChanged += Thousands_CheckedChanged;
            cbLeadingZeros.CheckedChanged += LeadingZeros_CheckedChanged;
            tbSample.TextChanged += FormattingSettingChanged;
            tbMissingValue.TextChanged += FormattingSettingChanged;

            // This runs after the handlers are wired, so setting the controls also updates the
            // enabled states and the label through those handlers.
            InitializeFieldFormat(initialFieldFormat);
        }

        private void InitializeFieldFormat(DocumentFieldFormat? initialFieldFormat)
        {
            // A null format, or any type not listed here, maps to index 0, which
            // BuildDocumentFieldFormat turns back into General.
            cbFormat.SelectedIndex = initialFieldFormat?.FormatType switch
            {
                DocumentFieldFormatType.Number => 1,
                DocumentFieldFormatType.Currency => 2,
                DocumentFieldFormatType.Percentage => 3,
                _ => 0
            };

            nudDecimalPlaces.Value = Math.Min(nudDecimalPlaces.Maximum, Math.Max(nudDecimalPlaces.Minimum, initialFieldFormat?.Decimals ?? 0));
            cbThousands.Checked = initialFieldFormat?.ThousandSeparator == true;
            cbLeadingZeros.Checked = initialFieldFormat?.LeadingZeros == true;

            tbMissingValue.Text = initialFieldFormat?.MissingValue ?? string.Empty;

            // A blank or missing culture name means the local settings are used. Otherwise the
            // stored name is selected in the list.
            rbUseLocalRegionalSettings.Checked = string.IsNullOrWhiteSpace(initialFieldFormat?.RegionalSettings);
            rbUseSpecificRegionalSettings.Checked = !rbUseLocalRegionalSettings.Checked;

            if (!string.IsNullOrWhiteSpace(initialFieldFormat?.RegionalSettings))
            {
                cbRegionalSettings.SelectedValue = initialFieldFormat.RegionalSettings;
            }

            // This is called directly because the radio button handlers fire only when Checked
            // actually changes value.
            UpdateRegionalSettingsEnabledState();

            UpdatePreview();
        }

        private void InitializeRegionalSettings()
        {
            var cultureOptions = CultureExtensions.GetCultureOptions();

            cbRegionalSettings.DisplayMember = nameof(CultureOption.DisplayName);
            cbRegionalSettings.ValueMember = nameof(CultureOption.Name);
            cbRegionalSettings.DataSource = cultureOptions;

            // Preselects the entry whose name matches the current culture, ignoring case. If
            // nothing matches, the selection made by binding stays.
            var currentCulture = cultureOptions.FirstOrDefault(culture => string.Equals(culture.Name, CultureInfo.CurrentCulture.Name, StringComparison.OrdinalIgnoreCase));
            if (currentCulture != null)
            {
                cbRegionalSettings.SelectedValue = currentCulture.Name;
            }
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

        private void Format_SelectedIndexChanged(object? sender, EventArgs e)
        {
            UpdateFormatOptionsEnabledState();
            UpdateDecimalPlacesLabel();
            UpdatePreview();
        }

        private void UpdateDecimalPlacesLabel()
        {
            // For Number (index 1) the label shows the format combo's own text. Every other format
            // uses the stored designer text.
            lblDecimalPlaces.Text = cbFormat.SelectedIndex == 1 ? cbFormat.Text : _decimalPlacesLabelText;
        }

        private void UpdateFormatOptionsEnabledState()
        {
            // Percentage (index 3) disables and clears both options. BuildDocumentFieldFormat
            // checks Enabled, so it then leaves LeadingZeros and ThousandSeparator unset.
            var include = cbFormat.SelectedIndex != 3;

            cbThousands.Enabled = include;
            cbLeadingZeros.Enabled = include;

            if (!include)
            {
                cbThousands.Checked = false;
                cbLeadingZeros.Checked = false;
            }
        }

        private void Thousands_CheckedChanged(object? sender, EventArgs e)
        {
            // Thousands and leading zeros exclude each other. Unchecking the other box also fires
            // that box's handler, which refreshes the preview again.
            if (cbThousands.Checked)
            {
                cbLeadingZeros.Checked = false;
            }
            UpdatePreview();
        }

        private void LeadingZeros_CheckedChanged(object? sender, EventArgs e)
        {
            if (cbLeadingZeros.Checked)
            {
                cbThousands.Checked = false;
            }
            UpdatePreview();
        }

        /// <summary>
        /// The preview and Save both use BuildDocumentFieldFormat, so the saved format matches what
        /// the preview showed.
        /// </summary>
        private void UpdatePreview()
        {
            var docFormat = BuildDocumentFieldFormat();

            tbPreview.Text = docFormat.FormatValue(tbSample.Text);
        }

        /// <summary>
        /// Builds a new Literal-type format from the current controls. A missing-value text that is
        /// blank or only whitespace is left unset. A culture is recorded only when the specific
        /// option is checked and the combo shows text, and it takes the selected entry's Name
        /// value.
        /// </summary>
        private DocumentFieldFormat BuildDocumentFieldFormat()
        {
            var docFormat = new DocumentFieldFormat { Type = DocumentFieldType.Literal };

            switch (cbFormat.SelectedIndex)
            {
                case 1: docFormat.FormatType = DocumentFieldFormatType.Number; break;
                case 2: docFormat.FormatType = DocumentFieldFormatType.Currency; break;
                case 3: docFormat.FormatType = DocumentFieldFormatType.Percentage; break;
                default: docFormat.FormatType = DocumentFieldFormatType.General; break;
            }

            if (!string.IsNullOrWhiteSpace(tbMissingValue.Text))
            {
                docFormat.MissingValue = tbMissingValue.Text;
            }
            if (cbLeadingZeros.Enabled)
            {
                docFormat.LeadingZeros = cbLeadingZeros.Checked;
            }
            if (cbThousands.Enabled) // Thousands not avalable for percentage
            {
                docFormat.ThousandSeparator = cbThousands.Checked;
            }
            docFormat.Decimals = (int)nudDecimalPlaces.Value;

            if (rbUseSpecificRegionalSettings.Checked && !string.IsNullOrWhiteSpace(cbRegionalSettings.Text))
            {
                docFormat.RegionalSettings = cbRegionalSettings.SelectedValue as string;
            }

            return docFormat;
        }

        /// <summary>
        /// FieldFormat is rebuilt here rather than taken from the preview, so it reflects the
        /// controls as they stand at the moment of the click.
        /// </summary>
        private void btnSave_Click(object sender, EventArgs e)
        {
            FieldFormat = BuildDocumentFieldFormat();

            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// Clearing FieldFormat lets the caller treat a null format together with
        /// DialogResult.Cancel as no change.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            FieldFormat = null;

            DialogResult = DialogResult.Cancel;
            Close();
        }
    }
}
