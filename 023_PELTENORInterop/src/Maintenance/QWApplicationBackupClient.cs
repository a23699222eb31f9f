/*
 * Serves COM backup and merge requests by checking that the named files exist and then delegating
 * to a data provider or a merge helper. Results go back as strings: empty means success; otherwise
 * the string is a fixed text for a missing file or the caught exception's message. Exceptions from
 * the archive and merge calls are logged and returned as text instead of propagating.
 */
using System;
using System.Runtime.InteropServices;

using AEQS = Lorvilor.QualityWindow.Domain;

using PELTENOR.Core.Infrastructure.Data;
using QW.Logging;

namespace PELTENOR.Interop.Maintenance
{
    [ComVisible(true)]
    [Guid("2EC215C2-5B71-4C97-B2AE-A1AFED2805E1")]
    [ClassInterface(ClassInterfaceType.None)]
    public class QWApplicationBackupClient : IQWApplicationBackupClient
    {
        private readonly static QWLogger _Logger = new(typeof(QWApplicationBackupClient));

        [DispId(1)]
        public string BackupApplication(string sourceApplication)
        {
            _Logger.LogInfo("Backing up application: " + sourceApplication);
            // A backup is simply an archive with the fixed suffix BACKUP.
            return Archive(sourceApplication, "BACKUP");
        }

        [DispId(2)]
        public string Archive(string sourceApplication, string suffix)
        {
            _Logger.LogInfo("Backing up application: " + sourceApplication + " with suffix: " + suffix);
            string message = string.Empty;

            // File.Exists returns false for a null or inaccessible path, so those cases also yield
            // the not-exist message.
            if (!System.IO.File.Exists(sourceApplication))
            {
                _Logger.LogError("Source application does not exist: " + sourceApplication);
                message = "Source application does not exist.";
                return message;
            }

            if (string.IsNullOrWhiteSpace(suffix))
            {
                // A null, empty or whitespace suffix falls back to ARCHIVE.
                suffix = "ARCHIVE";
            }

            try
            {
                // A new provider is created per call, and any failure inside it is caught below,
                // with its message returned.
                AEQS.DataProvider provider = new AEQS.LegacyDataProvider();
                provider.ArchiveApplication(sourceApplication, suffix);
            }
            catch (Exception ex)
            {
                _Logger.LogError("Error backing up application: " + sourceApplication, ex);
                message = ex.Message;
            }

            return message;
        }

        /// <summary>
        /// Merges the source database into the target database.
        /// </summary>
        [DispId(3)]
        public string MergeDatabases(string targetDatabase, string sourceDatabase)
        {
            _Logger.LogInfo("Merging database: " + sourceDatabase + " into target database: " + targetDatabase);

            // The source is checked first, so when both files are missing the caller sees only the
            // source message.
            if (!System.IO.File.Exists(sourceDatabase))
            {
                _Logger.LogError("[{name}] Source database does not exist: {sourceDatabase}", nameof(MergeDatabases), sourceDatabase);
                return "Source database does not exist.";
            }

            if (!System.IO.File.Exists(targetDatabase))
            {
                _Logger.LogError("[{name}] Target database does not exist: {targetDatabase}", nameof(MergeDatabases), targetDatabase);
                return "Target database does not exist.";
            }

            try
            {
                // The target is passed first, in the same order as this method's own parameters.
                SqliteMerge.MergeDatabases(targetDatabase, sourceDatabase);
                return string.Empty;
            }
            catch (Exception ex)
            {
                _Logger.LogError(ex, "[{name}] Error merging database: {sourceDatabase} into target database: {targetDatabase}", nameof(MergeDatabases), sourceDatabase, targetDatabase);
                return ex.Message;
            }
        }
    }
}
