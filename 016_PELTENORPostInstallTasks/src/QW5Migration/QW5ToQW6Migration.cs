/*
 * Carries Quality Window 5 configuration over to a Quality Window 6 install under
 * CommonApplicationData. Lazy properties build the folder paths and IniFileHelper objects and
 * cache them in the private fields for the life of the single shared Instance. Run needs the QW6
 * shared config to exist and the user to answer Yes. It then backs up that config and runs three
 * steps in order: shared-folder paths, open-dialog settings, then file copies. The last step reads
 * Qw5SharedPath, which the first step also uses to decide whether a shared folder is in play.
 */
using System;
using System.IO;
using PELTENOR.Shared;

namespace PELTENOR.PostInstallTasks.QW5Migration
{
    public class QW5ToQW6Migration : BasePostInstallTask
    {
        /// <summary>
        /// A getter-only auto-property initialised once, so every caller gets the same object and
        /// its cached paths.
        /// </summary>
        public static QW5ToQW6Migration Instance { get; } = new QW5ToQW6Migration();

        private string _qw5SharedConfigPath;
        private string _qw6SharedConfigPath;
        private string _qw5ProgramDataPath;
        private string _qw6ProgramDataPath;
        private IniFileHelper _qw5SharedConfig;
        private IniFileHelper _qw6SharedConfig;
        private IniFileHelper _qw5DlgConfig;
        private IniFileHelper _qw6DlgConfig;
        private string _qw5SharedPath;

        private string Qw5ProgramDataPath
        {
            get
            {
                if (string.IsNullOrEmpty(_qw5ProgramDataPath))
                {
                    _qw5ProgramDataPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), @"Lorvilor\QW50");
                }
                return _qw5ProgramDataPath;
            }
        }

        private string Qw6ProgramDataPath
        {
            get
            {
                if (string.IsNullOrEmpty(_qw6ProgramDataPath))
                {
                    _qw6ProgramDataPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), @"Lorvilor\QW6");
                }
                return _qw6ProgramDataPath;
            }
        }
        private string Qw5SharedConfigPath
        {
            get
            {
                if (string.IsNullOrEmpty(_qw5SharedConfigPath))
                {
                    _qw5SharedConfigPath = Path.Combine(Qw5ProgramDataPath, @"QW50SHARED.IQW");
                }
                return _qw5SharedConfigPath;
            }
        }
        private string Qw6SharedConfigPath
        {
            get
            {
                if (string.IsNullOrEmpty(_qw6SharedConfigPath))
                {
                    _qw6SharedConfigPath = Path.Combine(Qw6ProgramDataPath, @"QW6SHARED.IQW");
                }
                return _qw6SharedConfigPath;
            }
        }
        private IniFileHelper Qw5SharedConfig
        {
            get
            {
                if (_qw5SharedConfig == null)
                {
                    _qw5SharedConfig = new IniFileHelper(Qw5SharedConfigPath);
                }
                return _qw5SharedConfig;
            }
        }
        private IniFileHelper Qw6SharedConfig
        {
            get
            {
                if (_qw6SharedConfig == null)
                {
                    _qw6SharedConfig = new IniFileHelper(Qw6SharedConfigPath);
                }
                return _qw6SharedConfig;
            }
        }
        /// <summary>
        /// The value stays null while the QW5 shared config file is missing, so every read checks
        /// for the file again until it exists.
        /// </summary>
        private string Qw5SharedPath
        {
            get
            {
                if (_qw5SharedPath == null)
                {
                    if (Qw5SharedConfig.Exists())
                    {
                        _qw5SharedPath = Qw5SharedConfig.ReadValue("SYSTEM", "SHAREDPATH");
                    }
                }
                return _qw5SharedPath;
            }
        }
        private IniFileHelper Qw5DlgConfig
        {
            get
            {
                if (_qw5DlgConfig == null)
                {
                    _qw5DlgConfig = new IniFileHelper(Path.Combine(Qw5ProgramDataPath, @"QWDLG.IQW"));
                }
                return _qw5DlgConfig;
            }
        }
        private IniFileHelper Qw6DlgConfig
        {
            get
            {
                if (_qw6DlgConfig == null)
                {
                    _qw6DlgConfig = new IniFileHelper(Path.Combine(Qw6ProgramDataPath, @"QWDLG60.IQW"));
                }
                return _qw6DlgConfig;
            }
        }

        public override bool RequireUI()
        {
            return true;
        }

        public override bool CanTaskRun()
        {
            // Both program-data folders must already exist; the QW6 config file itself is checked
            // later, in Run.
            return base.CanTaskRun() &&
                Directory.Exists(Qw5ProgramDataPath) &&
                Directory.Exists(Qw6ProgramDataPath);
        }

        public override bool Run()
        {
            Log("Starting QW5 to QW6 migration tasks ...");

            if (!CanRun())
            {
                Log("Nothing to do. Exiting.");
                return true;
            }
            // Run returns true even when it stops here, so a missing QW6 config is only logged,
            // not reported as a failure.
            if (!Qw6SharedConfig.Exists())
            {
                Log("Quality Window 6 Shared configuration file '" + Qw6SharedConfigPath + "' not found. Please make sure Quality Window 6 is installed properly.");
                return true;
            }

            var qw5MigrationDialog = new QW5MigrationDialog();

            if (qw5MigrationDialog.ShowDialog(TaskForm) == System.Windows.Forms.DialogResult.Yes)
            {
                // The backup is taken before any step writes to the QW6 shared config.
                Qw6SharedConfig.Backup();
                MigrateSharedConfigPathsFromQW5();
                MigrateDlgSettingsFromQW5();
                CopyConfigFilesFromQW5();
            }
            else
            {
                Log("User cancelled the migration.");
            }

            Log("Done QW5 to QW6 migration tasks.");

            return true;
        }

        private void MigrateSharedConfigPathsFromQW5()
        {
            Log("Migrating from QW5 shared config settings ...");

            if (!Qw5SharedConfig.Exists())
            {
                Log("Did not find QW5 shared config setting file.");
                return;
            }

            // The root is the fallback when GetDirectoryNameSafe gives null, for example for a
            // path that is only a drive root.
            string qw5SharedConfigFileRoot = Path.GetPathRoot(Qw5SharedConfigPath);
            string qw5SharedConfigDirectory = PathUtils.GetDirectoryNameSafe(Qw5SharedConfigPath);

            // Not using shared folder
            if (
                string.IsNullOrEmpty(Qw5SharedPath) ||
                Qw5SharedPath.Equals(qw5SharedConfigDirectory ?? qw5SharedConfigFileRoot, StringComparison.InvariantCultureIgnoreCase)
            )
            {
                Log("QW5 is not using Shared Folder.");
                return;
            }
            // From here on every file key points into the shared folder. For example, a SHAREDPATH
            // of S:\QW gives RULESFILE S:\QW\QWRULES.IQW.
            Qw6SharedConfig.WriteValue("SYSTEM", "SHAREDPATH", Qw5SharedPath);
            Qw6SharedConfig.WriteValue("SYSTEM", "RULESFILE", Path.Combine(Qw5SharedPath, @"QWRULES.IQW"));
            Qw6SharedConfig.WriteValue("SYSTEM", "STATSFILE", Path.Combine(Qw5SharedPath, "QWSTATS.IQW"));
            Qw6SharedConfig.WriteValue("SYSTEM", "SECURITYFILE", Path.Combine(Qw5SharedPath, "QWSECURE.QWDB"));
            // The key name is written exactly as "GLOBALSCRIPT", the spelling a reader looks up.
            Qw6SharedConfig.WriteValue("SYSTEM", "GLOBALSCRIPT", Path.Combine(Qw5SharedPath, "QWSCRIPT.QWX6"));
            Qw6SharedConfig.WriteValue("SYSTEM", "UNITSFILE", Path.Combine(Qw5SharedPath, "QWUNITS.IQW"));
            Log("Done Migrating shared config settings.");
        }

        private void MigrateDlgSettingsFromQW5()
        {
            Log("Migrating from QW5 open dialog settings ...");

            if (!Qw5DlgConfig.Exists())
            {
                Log("Did not find QW5 open dialog setting file.");
                return;
            }

            // HOMEDIRECTORY from the QW5 dialog file goes into the QW6 shared config as DATAPATH,
            // not into the QW6 dialog file.
            string qw5HomeDirectory = Qw5DlgConfig.ReadValue("SETTINGS", "HOMEDIRECTORY");
            if (!string.IsNullOrEmpty(qw5HomeDirectory))
            {
                Log("Migrating from QW5 HOMEDIRECTORY to DATAPATH.");
                Qw6SharedConfig.WriteValue("SYSTEM", "DATAPATH", qw5HomeDirectory);
            }
            if (Qw6DlgConfig.Exists())
            {
                Qw6DlgConfig.Backup();
            }

            // Keys are read as FILE1, FILE2 and so on until the first empty or missing one. With
            // FILE1 and FILE3 set but no FILE2, only FILE1 is carried over.
            int i = 1;
            while (true)
            {
                string key = string.Format("FILE{0}", i);
                var filePath = Qw5DlgConfig.ReadValue("TEMPLATEFILES", key);
                if (string.IsNullOrEmpty(filePath))
                {
                    break;
                }
                Log("Adding QW5 recently opened file " + filePath + " to QW6." + Environment.NewLine);
                // Each entry keeps its key name but moves from the QW5 TEMPLATEFILES section to
                // the QW6 RECENTFILES section.
                Qw6DlgConfig.WriteValue("RECENTFILES", key, filePath);
                i = i + 1;
            }
            
            Log("Done migrating QW5 open dialog settings.");
        }

        private void Backup(string file)
        {
            // Backups from the same RunGuid share one folder, so saving the same file name twice
            // in that folder keeps only the last copy.
            var backupFolder = Path.Combine(Qw6ProgramDataPath, "Backup", Program.RunGuid.ToString());
            // The folder is created even when the file to save does not exist.
            if (!Directory.Exists(backupFolder))
            {
                Directory.CreateDirectory(backupFolder);
            }
            if (File.Exists(file))
            {
                File.Copy(file, Path.Combine(backupFolder, Path.GetFileName(file)), true);
            }
        }

        private void CopyConfigFilesFromQW5()
        {
            Log("Copying from QW5 setting files ...");

            // Copy script file (if not exists) only since script may be already compiled in QW6 folder during installations
            if (File.Exists(Path.Combine(Qw5ProgramDataPath, "QWSCRIPT.QWX")) && !File.Exists(Path.Combine(Qw6ProgramDataPath, "QWSCRIPT.QWX")))
            {
                Log("Copying QW5 QWSCRIPT.QWX.");
                Backup(Path.Combine(Qw6ProgramDataPath, "QWSCRIPT.QWX"));
                // The existence check above means the target is absent, so a copy without
                // overwrite does not throw.
                File.Copy(Path.Combine(Qw5ProgramDataPath, "QWSCRIPT.QWX"), Path.Combine(Qw6ProgramDataPath, "QWSCRIPT.QWX"), false);
            }

            // Copy rule file
            if (File.Exists(Path.Combine(Qw5ProgramDataPath, "QWRULES.IQW")))
            {
                Log("Copying QW5 QWRULES.IQW.");
                // Rules and stats files overwrite their QW6 copies, so the old QW6 file is saved
                // first.
                Backup(Path.Combine(Qw6ProgramDataPath, "QWRULES.IQW"));
                File.Copy(Path.Combine(Qw5ProgramDataPath, "QWRULES.IQW"), Path.Combine(Qw6ProgramDataPath, "QWRULES.IQW"), true);
            }
            // Copy stats file
            if (File.Exists(Path.Combine(Qw5ProgramDataPath, "QWSTATS.IQW")))
            {
                Log("Copying QW5 QWSTATS.IQW.");
                Backup(Path.Combine(Qw6ProgramDataPath, "QWSTATS.IQW"));
                File.Copy(Path.Combine(Qw5ProgramDataPath, "QWSTATS.IQW"), Path.Combine(Qw6ProgramDataPath, "QWSTATS.IQW"), true);
            }

            // QWSCRIPT.QWX6 goes to the same shared-folder location that GLOBALSCRIPT was pointed
            // at earlier. It is copied only when the folder exists and has no copy yet, so an
            // existing shared script is never replaced.
            if (
                !string.IsNullOrEmpty(Qw5SharedPath) &&
                Directory.Exists(Qw5SharedPath) &&
                !File.Exists(Path.Combine(Qw5SharedPath, "QWSCRIPT.QWX6")) &&
                File.Exists(Path.Combine(Qw6ProgramDataPath, "QWSCRIPT.QWX6"))
            )
            {
                Log("Copying QWSCRIPT.QWX6 to shared folder.");
                File.Copy(Path.Combine(Qw6ProgramDataPath, "QWSCRIPT.QWX6"), Path.Combine(Qw5SharedPath, "QWSCRIPT.QWX6"), false);
            }

            // Copy user groups (if does not exist) if qw5 shared path is different and there is an existing file in qw6
            if (
                !string.IsNullOrEmpty(Qw5SharedPath) &&
                Directory.Exists(Qw5SharedPath) &&
                !File.Exists(Path.Combine(Qw5SharedPath, "QWSECURE.QWDB")) &&
                File.Exists(Path.Combine(Qw6ProgramDataPath, "QWSECURE.QWDB"))
            )
            {
                Log("Copying QWSECURE.QWDB to shared folder.");
                File.Copy(Path.Combine(Qw6ProgramDataPath, "QWSECURE.QWDB"), Path.Combine(Qw5SharedPath, "QWSECURE.QWDB"), false);
            }

            Log("Done copying from QW5 setting files.");
        }
    }

}
