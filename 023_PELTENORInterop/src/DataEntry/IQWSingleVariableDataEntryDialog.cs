/*
 * Declares the COM entry point for a single-variable data-entry dialog. ShowDialog takes a config
 * object and optional repository and select objects, all as IDispatch.
 */
using System.Runtime.InteropServices;

namespace PELTENOR.Interop.DataEntry;

[ComVisible(true)]
[Guid("734222FB-3B8B-4625-99B2-CAAA0F244B46")]
public interface IQWSingleVariableDataEntryDialog
{
    IQWSingleVariableDataEntryDialogResult ShowDialog(
        [In][MarshalAs(UnmanagedType.IDispatch)] object config,
        [In][MarshalAs(UnmanagedType.IDispatch)] object? qwRepository,
        [In][MarshalAs(UnmanagedType.IDispatch)] object? qwSelect);
}
