/*
 * Declares the late-bound COM contract for application backup, archiving and database merging.
 * Each method returns a string message, which the implementing class leaves empty on success.
 */
using System.Runtime.InteropServices;

namespace PELTENOR.Interop.Maintenance
{
    [ComVisible(true)]
    [Guid("BC9291F1-1F85-47F1-9DC2-7C6336207EC1")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IQWApplicationBackupClient
    {
        [DispId(1)]
        [ComVisible(true)]
        string BackupApplication(string sourceApplication);

        [DispId(2)]
        [ComVisible(true)]
        string Archive(string sourceApplication, string suffix);

        [DispId(3)]
        [ComVisible(true)]
        string MergeDatabases(string targetDatabase, string sourceDatabase);
    }
}
