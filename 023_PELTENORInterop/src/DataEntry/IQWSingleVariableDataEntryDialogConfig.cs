/*
 * Declares the dual COM interface for the dialog settings a caller fills in. ShowDialog receives
 * its config only as a plain IDispatch object.
 */
using System.Runtime.InteropServices;

namespace PELTENOR.Interop.DataEntry;

[ComVisible(true)]
[Guid("1CFA38DD-B332-4D87-8C44-5C35B9A5A872")]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface IQWSingleVariableDataEntryDialogConfig
{
    string Title { get; set; }
    public int VariableIndex { get; set; }
    string InitialValue { get; set; }
    public string VariableName { get; set; }
}
