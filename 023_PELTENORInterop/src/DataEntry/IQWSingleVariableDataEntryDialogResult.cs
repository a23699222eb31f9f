/*
 * Declares the dual COM interface for what ShowDialog returns. Its three flags are marshalled as
 * VARIANT_BOOL, so script callers see -1 for true and 0 for false.
 */
using System.Runtime.InteropServices;

namespace PELTENOR.Interop.DataEntry;

[ComVisible(true)]
[Guid("7D98B6B2-D48E-40DC-99BC-84F79D24ADBC")]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface IQWSingleVariableDataEntryDialogResult
{
    public bool ReadOnly { [return: MarshalAs(UnmanagedType.VariantBool)] get; }
    bool Cancelled { [return: MarshalAs(UnmanagedType.VariantBool)] get; }
    string VariableValue { get; }
    string ErrorMessage { get; }
    bool HasError { [return: MarshalAs(UnmanagedType.VariantBool)] get; }
}
