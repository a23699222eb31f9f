/*
 * Declares a dual COM interface that lists an application's documents as a SAFEARRAY of BSTR and
 * runs one named document to an output path. RunDocument returns nothing, so its result carries no
 * success value.
 */
using System.Runtime.InteropServices;

namespace PELTENOR.Interop.DocComposer;

[ComVisible(true)]
[Guid("EE52DA70-A0E3-4A91-88C9-2B45A0C4BE88")]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface IQWDocComposerClient
{
    [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_BSTR)]
    string[] GetDocuments([In][MarshalAs(UnmanagedType.BStr)] string applicatioFileName);

    void RunDocument(
        [In][MarshalAs(UnmanagedType.BStr)] string applicationFileName,
        [In][MarshalAs(UnmanagedType.BStr)] string documentName,
        [In][MarshalAs(UnmanagedType.BStr)] string outputPath);
}
