/*
 * Declares a dual COM interface for maintenance on an application: a backup, an archive with a
 * suffix, and a merge of two databases. Each returns a string, and the DispIds 1 to 3 are fixed.
 */
using System.Runtime.InteropServices;

namespace PELTENOR.Interop.Maintenance;

[ComVisible(true)]
[Guid("98E72508-555C-49C6-A6E9-0D7D42C41E4D")]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface IQWApplicationBackupClient
{
    [DispId(1)]
    string BackupApplication([In][MarshalAs(UnmanagedType.BStr)] string sourceApplication);

    [DispId(2)]
    string Archive([In][MarshalAs(UnmanagedType.BStr)] string sourceApplication, [In][MarshalAs(UnmanagedType.BStr)] string suffix);

    /// <summary>
    /// The target database comes first and the source second, so swapping the arguments reverses
    /// the merge.
    /// </summary>
    [DispId(3)]
    string MergeDatabases([In][MarshalAs(UnmanagedType.BStr)] string targetDatabase,
        [In][MarshalAs(UnmanagedType.BStr)] string sourceDatabase);
}
