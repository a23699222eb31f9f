/*
 * Runs the post-install program both in a child process and in-process, against the machine-wide
 * configuration folders it reads. The constructor saves and clears each file a test may touch,
 * notes what the two folders held, and points SHAREDPATH at a fresh temporary folder. Dispose puts
 * the saved files back and deletes whatever the tests added. One test checks the quiet run's
 * database task and that a second run writes nothing; the other answers the migration dialog No
 * and then Yes.
 */
using System.Diagnostics;
using System.Windows.Forms;
using PELTENOR.PostInstallTasks.QW5Migration;
using Xunit;

namespace PELTENOR.PostInstallTasks.Tests
{
    /// <summary>
    /// Each test starts from a fresh CommonApplicationData\Lorvilor (QW6 with a temp folder as SHAREDPATH, no task
    /// history, no QW5 files) and puts back what was there afterwards.
    /// </summary>
    public class PostInstallTasksTests : IDisposable
    {
        private static readonly string Lorvilor = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Lorvilor");
        private static string QW6(string name = "") => Path.Combine(Lorvilor, "QW6", name);
        private static string QW5(string name = "") => Path.Combine(Lorvilor, "QW50", name);
        /// <summary>
        /// Saved contents for each file, or null where the file did not exist.
        /// </summary>
        private readonly Dictionary<string, byte[]> _files = new();
        /// <summary>
        /// Entries in each folder before the test, or null where the folder did not exist.
        /// </summary>
        private readonly Dictionary<string, string[]> _dirs = new();
        private readonly string _temp = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "qwpit" + Guid.NewGuid().ToString("N"))).FullName;

        public PostInstallTasksTests()
        {
            foreach (var f in new[] { QW6("QW6SHARED.IQW"), QW6("QW.PostInstallTasks.IQW"), QW6("QW.PostInstallTasks.log"), QW6("QWRULES.IQW"), QW6("QWDLG60.IQW"), QW5("QW50SHARED.IQW"), QW5("QWDLG.IQW"), QW5("QWRULES.IQW") })
            {
                _files[f] = File.Exists(f) ? File.ReadAllBytes(f) : null;
                File.Delete(f);
            }
            foreach (var d in new[] { QW6("Backup"), QW5() })
                _dirs[d] = Directory.Exists(d) ? Directory.GetFileSystemEntries(d) : null;
            Directory.CreateDirectory(QW6());
            File.WriteAllText(QW6("QW6SHARED.IQW"), $"[SYSTEM]\nSHAREDPATH={_temp}\n");
        }

        public void Dispose()
        {
            foreach (var f in _files)
                if (f.Value == null) File.Delete(f.Key); else File.WriteAllBytes(f.Key, f.Value);
            // A folder that did not exist before is removed whole; otherwise only the entries
            // added since the constructor ran are deleted.
            foreach (var d in _dirs.Where(d => Directory.Exists(d.Key)))
                foreach (var e in d.Value == null ? new[] { d.Key } : Directory.GetFileSystemEntries(d.Key).Except(d.Value))
                    if (Directory.Exists(e)) Directory.Delete(e, true); else File.Delete(e);
            Directory.Delete(_temp, true);
        }

        private static int RunQuiet()
        {
            // Starts the built program under mono from the test output folder with /quiet.
            // MONO_IOMAP=all lets Mono match paths regardless of case and slash direction.
            var start = new ProcessStartInfo("mono", "PELTENOR.PostInstallTasks.exe /quiet") { UseShellExecute = false, WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory };
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            using var process = Process.Start(start);
            process.WaitForExit();
            return process.ExitCode;
        }

        [Fact]
        public void QuietRunMigratesBothDatabasesAndASecondRunFindsNothingToDo()
        {
            Assert.Equal(0, RunQuiet());
            Assert.Equal("True", new IniFileHelper(QW6("QW.PostInstallTasks.IQW")).ReadValue("TASKS", "DBMaintenanceTask"));
            // Both databases and their lock files are expected in the shared temporary folder.
            var files = new[] { "QWDATA.QWSDB", "QWDATA.LOGS.QWSDB", "QWDATA.QWSDB.lock", "QWDATA.LOGS.QWSDB.lock" }.Select(f => Path.Combine(_temp, f)).ToList();
            var written = files.Select(File.GetLastWriteTimeUtc).ToList();
            Assert.All(files, f => Assert.True(File.Exists(f), f));

            // Nothing pending: the migration lock is not taken and neither database is written.
            Thread.Sleep(1100);
            // The one-second sleep above makes any rewrite show up as a changed timestamp.
            Assert.Equal(0, RunQuiet());
            Assert.Equal(written, files.Select(File.GetLastWriteTimeUtc));
        }

        /// <summary>Starts the program as Program.Main does without /quiet (its window), the test answering the dialog.</summary>
        private static void RunWindowed(DialogResult answer)
        {
            using var timer = new System.Windows.Forms.Timer { Interval = 200, Enabled = true };
            // Setting DialogResult on a modal dialog closes it with that answer.
            timer.Tick += (s, e) => Application.OpenForms.OfType<QW5MigrationDialog>().ToList().ForEach(d => d.DialogResult = answer);
            // Invokes the program's entry point with no arguments. The call blocks until the
            // program ends, while the timer answers the dialog.
            typeof(QW5MigrationDialog).Assembly.EntryPoint.Invoke(null, null);
        }

        [Fact]
        public void QW5SettingsAndFilesMoveToQW6OnlyWhenTheUserSaysYes()
        {
            Directory.CreateDirectory(QW5());
            var shared = Directory.CreateDirectory(Path.Combine(_temp, "qw5shared")).FullName;
            new IniFileHelper(QW5("QW50SHARED.IQW")).WriteValue("SYSTEM", "SHAREDPATH", shared);
            var dlg = new IniFileHelper(QW5("QWDLG.IQW"));
            dlg.WriteValue("SETTINGS", "HOMEDIRECTORY", "/data/qw5");
            dlg.WriteValue("TEMPLATEFILES", "FILE1", "/data/qw5/A.QWT");
            dlg.WriteValue("TEMPLATEFILES", "FILE2", "/data/qw5/B.QWT");
            File.WriteAllText(QW5("QWRULES.IQW"), "[RULE]\nCODE=HIGH\n");
            // The QW6 shared file gets an old GLOBALSCRIPT, so a Yes run has something to replace.
            File.AppendAllText(QW6("QW6SHARED.IQW"), "GLOBALSCRIPT=OLD.QWX6\n");
            var qw6Shared = File.ReadAllText(QW6("QW6SHARED.IQW"));

            RunWindowed(DialogResult.No);
            // Answering No leaves the shared file unchanged and writes neither the dialog file nor
            // the rules file.
            Assert.Equal(qw6Shared, File.ReadAllText(QW6("QW6SHARED.IQW")));
            Assert.False(File.Exists(QW6("QWDLG60.IQW")) || File.Exists(QW6("QWRULES.IQW")));

            File.Delete(QW6("QW.PostInstallTasks.IQW")); // the No run recorded the task as done
            RunWindowed(DialogResult.Yes);
            var qw6 = new IniFileHelper(QW6("QW6SHARED.IQW"));
            // After Yes, SHAREDPATH comes from the old shared file, RULESFILE points to a file
            // under that path, and DATAPATH takes the old HOMEDIRECTORY.
            Assert.Equal((shared, Path.Combine(shared, "QWRULES.IQW"), "/data/qw5"), (qw6.ReadValue("SYSTEM", "SHAREDPATH"), qw6.ReadValue("SYSTEM", "RULESFILE"), qw6.ReadValue("SYSTEM", "DATAPATH")));
            Assert.Equal(Path.Combine(shared, "QWSCRIPT.QWX6"), qw6.ReadValue("SYSTEM", "GLOBALSCRIPT"));
            // Template entry FILE2 is carried into RECENTFILES under the same key.
            Assert.Equal("/data/qw5/B.QWT", new IniFileHelper(QW6("QWDLG60.IQW")).ReadValue("RECENTFILES", "FILE2"));
            Assert.Equal("[RULE]\nCODE=HIGH\n", File.ReadAllText(QW6("QWRULES.IQW")));
        }
    }
}
