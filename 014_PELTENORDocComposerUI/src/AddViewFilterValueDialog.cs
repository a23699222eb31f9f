using PELTENOR.DocComposer.UI.Controls;
using System;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI
{
    /// <summary>
    /// Provides a dialog for selecting view filter values. The dialog allows users to filter and select values from a predefined
    /// list, returning the position of the selected filter for use in the parent form.
    /// </summary>
    public partial class AddViewFilterValueDialog : Syncfusion.WinForms.Controls.SfForm
    {
        /// <summary>
        /// Returned positions skip the first two slots. The first listed item (Index 0) is reported
        /// as position 2.
        /// </summary>
        private const int USER_FILTER_START_INDEX = 2; // Used to offset the filter position by 2 to account for the first two users defined filters.

        /// <summary>
        /// Gets the index position of the currently selected filter, offset by the user filter start index.
        /// </summary>
        public int FilterPosition
        {
            get
            {
                // Returns -1 when nothing is selected. The offset is added only for a real
                // selection.
                if (ListViewFilters.SelectedItems.Count == 0)
                {
                    return -1;
                }

                // Tag holds the row's place in the full list of filter values, so rows hidden
                // by a search text are still counted.
                return (int)ListViewFilters.SelectedItems[0].Tag + USER_FILTER_START_INDEX;
            }
        }

        /// <summary>
        /// Gets a value indicating whether the list contains one or more filters.
        /// </summary>
        public bool HasFilters
        {
            get
            {
                // Counts only the rows currently shown, so a search text that matches nothing
                // makes this false.
                return ListViewFilters.Items.Count > 0;
            }
        }

        private readonly ViewFilterValuesDataSource _viewFilterDataSource = new();

        /// <summary>
        /// Initializes a new instance of the AddViewFilterValueDialog class.
        /// </summary>
        /// <remarks>This constructor sets up the form components, applies runtime styling to the form, and sets a watermark on the filter text
        /// box to guide user input. Use this dialog to allow users to add or select view filter values within the application.</remarks>
        public AddViewFilterValueDialog()
        {
            InitializeComponent();

            // Set the runtime style of the form
            PELTENOR.UI.WinForms.Infrastructure.ModuleInitializer.SetFormRuntimeStyle(this);

            TextFilter.SetWatermark("Search...");

            LoadFilterValues();
        }

        /// <summary>
        /// Loads the filter values into the list view, filtered according to the current text in the filter input control.
        /// </summary>
        private void LoadFilterValues()
        {
            ListViewFilters.Items.Clear();

            string filter = TextFilter.Text.ToLower();
            System.Collections.Generic.IEnumerable<ViewFilterEntry> filterEntries = _viewFilterDataSource.GetFilteredValues(filter);
            System.Collections.Generic.List<ViewFilterEntry> allEntries = new(_viewFilterDataSource.GetFilteredValues(string.Empty));

            foreach (ViewFilterEntry filterEntry in filterEntries)
            {
                // Column order And/Or, group start, Variable, Operator, Value, group end must
                // match the designer's header order.
                ListViewItem item = new(filterEntry.AndOr);
                item.SubItems.Add(filterEntry.GroupStart);
                item.SubItems.Add(filterEntry.VariableName);
                item.SubItems.Add(filterEntry.Condition);
                item.SubItems.Add(filterEntry.Value);
                item.SubItems.Add(filterEntry.GroupEnd);
                item.Tag = allEntries.IndexOf(filterEntry);
                ListViewFilters.Items.Add(item);
            }
        }

        /// <summary>
        /// Closes the dialog and indicates that the operation was canceled.
        /// </summary>
        private void ButtonCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// Handles the Click event of the OK button.
        /// </summary>
        private void ButtonOk_Click(object sender, EventArgs e)
        {
            // Without this check the caller would read FilterPosition as -1 after an OK result.
            if (ListViewFilters.SelectedItems.Count == 0)
            {
                MessageBox.Show("Please select a view filter value to add.", "No View Filter Value Selected", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            DialogResult = DialogResult.OK;
            Close();
        }

        private void TextFilter_TextChanged(object sender, EventArgs e)
        {
            LoadFilterValues();
        }
    }
}
