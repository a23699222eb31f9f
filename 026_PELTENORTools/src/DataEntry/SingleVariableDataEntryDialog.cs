using System;
using System.Windows.Forms;
using PELTENOR.LegacyCOM.Interop.QWRep60;

namespace PELTENOR.Tools.DataEntry
{
    /// <summary>
    /// Configuration for SingleVariableDataEntryDialog.
    /// </summary>
    public class SingleVariableDataEntryDialogConfig
    {
        /// <summary>
        /// Repository wrapper for accessing the repository.
        /// </summary>
        public QWRepositoryWrapper RepositoryWrapper { get; set; }

        /// <summary>
        /// Index of the variable to edit.
        /// </summary>
        public int VariableIndex { get; set; }

        /// <summary>
        /// Name of the variable to edit.
        /// </summary>
        public string VariableName { get; set; }

        /// <summary>
        /// Optional dialog title. If not specified, defaults to "Data Entry".
        /// </summary>
        public string Title { get; set; } = "Data Entry";

        /// <summary>
        /// Optional initial value to populate the input control.
        /// </summary>
        public string InitialValue { get; set; } = string.Empty;
    }

    /// <summary>
    /// Result from SingleVariableDataEntryDialog.
    /// </summary>
    public class SingleVariableDataEntryDialogResult
    {
        /// <summary>
        /// Indicates whether the input control was read-only.
        ///
        /// In QW6, if the input control is read-only (e.g. lookup), the dialog 
        /// will return immediately without showing the window. In such case, check 
        /// this field. If true, the input control was read-only and the dialog did not
        /// show any window.
        /// </summary>
        public bool ReadOnly { get; set; }

        /// <summary>
        /// The user entered value.
        /// </summary>
        public string VariableValue { get; set; } = string.Empty;

        /// <summary>
        /// Indicates whether the user cancelled the dialog.
        /// </summary>
        public bool Cancelled { get; set; }

        /// <summary>
        /// Indicates any error that occurred during dialog operation.
        /// </summary>
        public string ErrorMessage { get; set; } = string.Empty;

        /// <summary>
        /// Indicates whether any errors occurred during dialog operation.
        /// </summary>
        public bool HasError => !string.IsNullOrEmpty(ErrorMessage);
    }
}
