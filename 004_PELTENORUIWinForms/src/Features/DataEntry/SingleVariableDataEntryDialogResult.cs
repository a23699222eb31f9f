/*
 * Carries the dialog's outcome: the entered value, the read-only and cancelled flags, and an error
 * message.
 */
namespace PELTENOR.UI.WinForms.Features.DataEntry
{
    public class SingleVariableDataEntryDialogResult
    {
        public string VariableValue { get; set; } = string.Empty;
        public bool ReadOnly { get; set; }
        public bool Cancelled { get; set; }
        /// <summary>
        /// A null or empty ErrorMessage means there is no error.
        /// </summary>
        public bool HasError { get { return !string.IsNullOrEmpty(ErrorMessage); } }
        public string ErrorMessage { get; set; } = string.Empty;
    }
}
