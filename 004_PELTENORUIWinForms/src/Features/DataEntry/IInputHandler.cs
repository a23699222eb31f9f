/*
 * Defines a data-entry input handler contract that covers configuration, value access, validation,
 * read-only state with a reason, protection toggling, output formatting, and integer-keyed updated
 * values read through a repository wrapper.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using PELTENOR.LegacyCOM.Interop.QWRep60;

namespace PELTENOR.UI.WinForms.Features.DataEntry;

public interface IInputHandler
{
    Control? InitialFocus { get; }
    bool ReadOnly { get; }
    string? ReadOnlyReason { get; }
    string? Value { get; set; }
    string GetFormattedValueForOutputFile();
    bool Configure(string? initialValue);
    string? GetValidationError();
    void Unprotect();
    void ResetProtected();
    IReadOnlyDictionary<int, string> GetUpdatedValues(QWRepositoryWrapper repository);
}
