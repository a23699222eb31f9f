using PELTENOR.DocComposer.UI.Controls;
using PELTENOR.LegacyCOM.Interop.QWRep60;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI
{
    public partial class AddStatisticDialog : Syncfusion.WinForms.Controls.SfForm
    {
        /// <summary>
        /// Reads the V# column of the selected row, which holds the VariableNo written by
        /// LoadVariables. Returns -1 when nothing is selected, so callers must check the selection
        /// first.
        /// </summary>
        public int VariableNo
        {
            get
            {
                if (ListVariables.SelectedItems.Count == 0)
                {
                    return -1;
                }

                // Int32.Parse throws on text that is not a number, so this depends on the first
                // column only ever being filled from VariableNo.
                return Int32.Parse(ListVariables.SelectedItems[0].Text);
            }
        }

        public string VariableName
        {
            get
            {
                if (ListVariables.SelectedItems.Count == 0)
                {
                    return String.Empty;
                }

                // SubItems[0] is the item text (V#), so index 2 is the Name column. The order
                // Type, Name, Units, Decimals in LoadVariables must stay in step with these
                // indices.
                return ListVariables.SelectedItems[0].SubItems[2].Text;
            }
        }

        public string StatisticAbbreviation
        {
            get
            {
                if (ListStatistics.SelectedItems.Count == 0)
                {
                    return String.Empty;
                }

                return ListStatistics.SelectedItems[0].Text;
            }
        }

        /// <summary>
        /// Gets the number of decimals of the currently selected variable.
        /// Used as the default decimal count when the formatting dialog is first opened.
        /// Returns 0 when no variable is selected or the value cannot be parsed.
        /// </summary>
        private int VariableDecimals
        {
            get
            {
                if (ListVariables.SelectedItems.Count == 0)
                {
                    return 0;
                }

                // Listing column SubItems[4] holds the decimal count for numeric variable types
                return Int32.TryParse(ListVariables.SelectedItems[0].SubItems[4].Text, out int decimals)
                    ? decimals
                    : 0;
            }
        }

        private readonly VariablesDataSource _variablesDataSource = new();
        private readonly StatisticsDataSource _statisticsDataSource = new();

        public string CustomProperty { get; private set; } = String.Empty;
        public DocumentFieldFormat? FieldFormat { get; private set; }

        /// <summary>
        /// Lists are filled before UpdateFormattingEnabledState runs. With nothing selected yet,
        /// the formatting panel starts disabled.
        /// </summary>
        public AddStatisticDialog()
        {
            InitializeComponent();

            // Set the runtime style of the form
            PELTENOR.UI.WinForms.Infrastructure.ModuleInitializer.SetFormRuntimeStyle(this);

            // Set the watermark for the text filters
            TextFilterStatistics.SetWatermark("Search...");
            TextFilterVariables.SetWatermark("Search...");

            // Attach events
            ListVariables.SelectedIndexChanged += ListVariables_SelectedIndexChanged;
            // These handlers are attached in code, not in the designer. Each selection change
            // drops any stored FieldFormat, because that format was built for the previous
            // variable and statistic pair.
            ListStatistics.SelectedIndexChanged += ListStatistics_SelectedIndexChanged;

            LoadVariables();
            LoadStatistics();
            UpdateFormattingEnabledState();
        }

        private void ButtonCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// Both checks run, and the statistic message overwrites the variable one. When both are
        /// missing, only "Please select a statistic" is shown.
        /// </summary>
        private void ButtonOk_Click(object sender, EventArgs e)
        {
            string errorMsg = String.Empty;

            if (ListVariables.SelectedItems.Count == 0)
            {
                errorMsg = "Please select a variable to add.";
            }

            // Check if any statistic is selected
            if (ListStatistics.SelectedItems.Count == 0)
            {
                errorMsg = "Please select a statistic to add.";
            }

            // If either is missing, show a message box
            if (!String.IsNullOrEmpty(errorMsg))
            {
                MessageBox.Show(errorMsg, "Add Statistic", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // Check if the selected statistic is "V_Property"
            if (ListStatistics.SelectedItems[0].Text == "V_Property")
            {
                // Open the custom dialog to select a property
                var properties = _variablesDataSource.GetPropertiesForVariableNo(VariableNo);
                // V_Property cannot finish without a property to pick, so the dialog stays open
                // instead of closing with OK.
                if (properties.Count == 0)
                {
                    MessageBox.Show("The selected variable does not have any custom properties set.", "No Properties Available", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return; // Exit if there are no properties to select
                }

                // If the selector is cancelled, CustomProperty keeps its earlier value. A property
                // picked on a previous OK attempt therefore still passes the check below, because
                // nothing resets CustomProperty.
                using (CustomPropertySelector customPropertySelector = new(properties))
                {
                    if (customPropertySelector.ShowDialog() == DialogResult.OK)
                    {
                        CustomProperty = customPropertySelector.SelectedPropertyName;
                    }
                }

                // A property must have been selected to continue
                if (String.IsNullOrEmpty(CustomProperty))
                {
                    MessageBox.Show("Please select a custom property.", "No Property Selected", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return; // Exit if no property is selected
                }
            }

            // FieldFormat and CustomProperty are read by the caller after an OK result.
            // FieldFormat stays null when no formatting was applied.
            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// Loads the variables in the ListVariables control based on the filter applied in TextFilterVariables.
        /// It clears the existing items and adds new ones that match the filter.
        /// </summary>
        private void LoadVariables()
        {
            ListVariables.Items.Clear();

            // The filter is lowercased before it is handed to the data source. Matching is
            // expected to compare against lowercased values.
            string filter = TextFilterVariables.Text.ToLower();
            IEnumerable<QWDataFieldWrapper> variables = _variablesDataSource.GetFilteredVariables(filter);

            foreach (QWDataFieldWrapper variable in variables)
            {
                ListViewItem item = new(variable.VariableNo.ToString());
                item.SubItems.Add(variable.Type.ToString());
                item.SubItems.Add(variable.Name);
                item.SubItems.Add(variable.Units);
                // The Decimals column is filled only for the DECIMAL1 to DECIMAL4 types and left
                // empty otherwise. An empty cell makes VariableDecimals fall back to 0.
                item.SubItems.Add(variable.Type is QWDataFieldTypes.Numeric or QWDataFieldTypes.Average or QWDataFieldTypes.Range or QWDataFieldTypes.Calculated ? variable.Decimals.ToString() : String.Empty);
                ListVariables.Items.Add(item);
            }
        }

        /// <summary>
        /// Loads the statistics into the statistics list view.
        /// This method clears the current items in the list view and populates it with filtered statistics
        /// based on the specified filter criteria.
        /// </summary>
        private void LoadStatistics()
        {
            ListStatistics.Items.Clear();

            string filter = TextFilterStatistics.Text.ToLower();
            IEnumerable<QWStatisticWrapper> statistics = _statisticsDataSource.GetFilteredStatistics(filter);

            foreach (QWStatisticWrapper statistic in statistics)
            {
                ListViewItem item = new(statistic.Abbreviation);
                item.SubItems.Add(statistic.Description);
                ListStatistics.Items.Add(item);
            }
        }

        private void TextFilterStatistics_TextChanged(object sender, EventArgs e)
        {
            LoadStatistics();
        }

        private void TextFilterVariables_TextChanged(object sender, EventArgs e)
        {
            LoadVariables();
        }

        private void ListVariables_SelectedIndexChanged(object sender, EventArgs e)
        {
            ClearFormatting();
            UpdateFormattingEnabledState();
        }

        private void ListStatistics_SelectedIndexChanged(object sender, EventArgs e)
        {
            ClearFormatting();
            UpdateFormattingEnabledState();
        }

        /// <summary>
        /// Enables formatting controls only when a variable and a statistic are both selected.
        /// Formatting is specific to a variable/statistic pair, so it is disabled when no pair is chosen.
        /// </summary>
        private void UpdateFormattingEnabledState()
        {
            // Tests the name and abbreviation text, not only the selection count. A selected
            // variable with a blank name still leaves formatting disabled.
            flowFormatting.Enabled = !String.IsNullOrWhiteSpace(VariableName)
                                  && !String.IsNullOrWhiteSpace(StatisticAbbreviation);
        }

        /// <summary>
        /// Opens the formatting dialog pre-populated with the decimal count of the selected
        /// variable. Once the user confirms, the toolbar switches to show the
        /// current Format label along with Edit and Clear controls.
        /// </summary>
        private void btnApplyFormat_Click(object sender, EventArgs e)
        {
            using IFormattingDialog formattingDialog = CreateFormattingDialog();
            if (formattingDialog.ShowDialog(this) == DialogResult.OK)
            {
                FieldFormat = formattingDialog.FieldFormat;

                btnApplyFormat.Visible = false;
                btnClearFormat.Visible = true;
                btnEditFormat.Visible = true;
                lblFormat.Visible = true;
                // Shows the format's own ToString text as the summary next to the Edit and Clear
                // buttons.
                lblFormat.Text = FieldFormat.ToString();
            }
        }

        private void btnClearFormat_Click(object sender, EventArgs e)
        {
            ClearFormatting();
        }

        /// <summary>
        /// Clears the currently stored field format and resets the toolbar to its default state,
        /// allowing the user to re-apply formatting from scratch.
        /// </summary>
        private void ClearFormatting()
        {
            FieldFormat = null;

            btnApplyFormat.Visible = true;
            btnClearFormat.Visible = false;
            btnEditFormat.Visible = false;
            lblFormat.Visible = false;
        }

        /// <summary>
        /// Opens the formatting dialog pre-populated with the current format so individual
        /// settings can be changed without re-selecting all options.
        /// </summary>
        private void btnEditFormat_Click(object sender, EventArgs e)
        {
            using IFormattingDialog formattingDialog = CreateFormattingDialog(FieldFormat);
            if (formattingDialog.ShowDialog(this) == DialogResult.OK)
            {
                FieldFormat = formattingDialog.FieldFormat;
                lblFormat.Text = FieldFormat.ToString();
            }
        }

        /// <summary>
        /// Builds and returns the formatting dialog appropriate for the currently selected statistic.
        /// Statistics starting with "V_" use a text-only dialog, except "V_MAX_ALLOW" and "V_MIN_ALLOW";
        /// all other statistics use the numeric dialog.
        /// When reopening from an existing format, the stored format is used as the starting point
        /// so the user always sees their current settings.
        /// </summary>
        private IFormattingDialog CreateFormattingDialog(DocumentFieldFormat? fieldFormat = null)
        {
            // Dispatch on the prefix is case-insensitive. For example, "v_label" goes to the text
            // dialog, while "V_MIN_ALLOW" and any statistic without the "V_" prefix go to the
            // numeric dialog.
            string statisticAbbreviation = StatisticAbbreviation;
            string formattingHeader = $"{VariableName} (V{VariableNo}) - {statisticAbbreviation}";

            // Check if the statistic is a text statistic (e.g. V_Label)
            if (statisticAbbreviation.StartsWith("V_", StringComparison.OrdinalIgnoreCase))
            {
                // If it is a V_MAX_ALLOW or V_MIN_ALLOW statistic, use the numeric dialog
                if (statisticAbbreviation.Equals("V_MAX_ALLOW", StringComparison.OrdinalIgnoreCase)
                    || statisticAbbreviation.Equals("V_MIN_ALLOW", StringComparison.OrdinalIgnoreCase))
                {
                    // On first open the numeric dialog gets CarefulRound with the variable's own
                    // decimals. A DECIMAL2 variable therefore starts at 2, and a non-decimal
                    // variable starts at 0.
                    return new FormattingNumericDialog(formattingHeader, initialFieldFormat: fieldFormat ?? CreateDefaultNumericFieldFormat());
                }

                // If the document field is a text statistic, use the text formatting dialog
                return new FormattingTextDialog(formattingHeader, fieldFormat);
            }

            return new FormattingNumericDialog(formattingHeader, initialFieldFormat: fieldFormat ?? CreateDefaultNumericFieldFormat());
        }

        private DocumentFieldFormat CreateDefaultNumericFieldFormat()
        {
            return new()
            {
                Type = DocumentFieldType.CarefulRound,
                Decimals = VariableDecimals,
            };
        }
    }
}
