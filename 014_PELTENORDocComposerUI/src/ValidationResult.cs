/*
 * Collects error messages and shows them in a Windows Forms warning box. The result stays valid
 * until an error is added. Errors are joined as dash-prefixed lines, and that text forms the body
 * of the message box.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI
{
    /// <summary>
    /// Collects validation errors found in a document and presents them to the user.
    /// </summary>
    public class ValidationResult
    {
        private readonly List<string> _errors = new List<string>();
        public bool IsValid => !_errors.Any();

        public IReadOnlyList<string> Errors => _errors;

        public void AddError(string message) => _errors.Add(message);

        public string GetValidationErrorsAsString()
        {
            if (_errors.Count == 0) return string.Empty;
            string errorString = "";
            foreach (string error in _errors)
            {
                errorString += "- " + error + "\n";
            }

            // Drops the final newline, so errors "A" and "B" give "- A\n- B" with no trailing
            // blank line.
            return errorString.TrimEnd('\n');
        }

        public void ShowValidationErrors(string optionalMessage = null)
        {
            // A null optionalMessage joins as empty text, so the box then ends with two blank
            // lines.
            MessageBox.Show(
                "The following issues where found with the document: " + Environment.NewLine
                + Environment.NewLine + GetValidationErrorsAsString()
                + Environment.NewLine + Environment.NewLine + optionalMessage,
                "Document Errors",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning);
        }
    }
}
