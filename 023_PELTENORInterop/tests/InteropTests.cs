/*
 * Drives the interop clients end to end against real files on disk. A class fixture points the
 * machine-wide QW6SHARED.IQW at a temp folder that holds one rule, and it turns alarms on. Each
 * test gets its own application folder with a small template and data file. The tests cover alarm
 * calculation, acknowledgement, comments and history; e-mail queueing; moving and purging a
 * log-sheet record; backup and database merge; a document run with its dialogs answered; and the
 * two polling watchers. Parallel runs are disabled for the whole assembly, so the tests run one at
 * a time while the fixture's machine-wide file is swapped in.
 */
using Microsoft.Data.Sqlite;
using PELTENOR.Core.Configuration.Options;
using PELTENOR.Core.Infrastructure.Messaging;
using PELTENOR.DocComposer;
using PELTENOR.Interop.Alarms;
using PELTENOR.Interop.Applications;
using PELTENOR.Interop.DataEntry;
using PELTENOR.Interop.DocComposer;
using PELTENOR.Interop.FileWatcher;
using PELTENOR.Interop.Maintenance;
using PELTENOR.Interop.Notifications;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PELTENOR.Interop.Tests
{
    /// <summary>
    /// A temp folder as SHAREDPATH (and its rules file) in the machine's QW6SHARED.IQW, put back afterwards; alarms on.
    /// </summary>
    public sealed class SharedFolder : IDisposable
    {
        /// <summary>
        /// The path sits under CommonApplicationData, so it is one file per machine; its prior
        /// content is kept so that Dispose can put it back.
        /// </summary>
        private static readonly string IqwPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Lorvilor", "QW6", "QW6SHARED.IQW");
        /// <summary>
        /// Null when the file did not exist beforehand, which tells Dispose to delete it instead of
        /// restoring it.
        /// </summary>
        private readonly string _saved;
        /// <summary>
        /// A fresh, uniquely named folder per fixture; Dispose deletes it together with every
        /// per-test application folder inside it.
        /// </summary>
        public readonly string Dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "qw023" + Guid.NewGuid().ToString("N"))).FullName;

        public SharedFolder()
        {
            // The IQW folder may be absent on a clean machine, and WriteAllText would fail without
            // it.
            Directory.CreateDirectory(Path.GetDirectoryName(IqwPath));
            _saved = File.Exists(IqwPath) ? File.ReadAllText(IqwPath) : null;
            File.WriteAllText(IqwPath, $"[SYSTEM]\nSHAREDPATH={Dir}\nRULESFILE={Path.Combine(Dir, "QWRULES.IQW")}\n");
            // A single rule named HIGH with condition '>' and zone USL; the application template
            // refers to it by name in its [RULES] section.
            File.WriteAllText(Path.Combine(Dir, "QWRULES.IQW"), "[RULE]\nCODE=HIGH\nCOND=>\nMIN=1\nMAX=1\nZONE=USL\n");
            // The options are saved before any test runs, and the alarm test checks
            // IsAlarmsEnabled against this setting.
            var options = GlobalOptions.Create();
            options.EnableAlarms = true;
            options.Save();
        }

        public void Dispose()
        {
            if (_saved == null) File.Delete(IqwPath); else File.WriteAllText(IqwPath, _saved);
            Directory.Delete(Dir, true);
        }
    }

    /// <summary>
    /// Calls the clients as the old suite's programs do, on an application made for each test: Date, Time and Temp
    /// (USL 100, rule HIGH); its last record (150 at 11:00) breaks the rule.
    /// </summary>
    public class InteropTests : IClassFixture<SharedFolder>
    {
        private readonly string _dir;
        private readonly string _app;

        public InteropTests(SharedFolder shared)
        {
            // xUnit builds a new instance for every test, so each test gets its own subfolder and
            // never sees another test's archives, databases or documents.
            _dir = Directory.CreateDirectory(Path.Combine(shared.Dir, Guid.NewGuid().ToString("N"))).FullName;
            _app = Path.Combine(_dir, "Plant.QWT");
            // Temp is the only field with rules and a USL; its DECIMALS=1 is why the alarm's last
            // value reads "150.0" and not "150".
            File.WriteAllText(_app, "[GENERAL]\nTITLE=Plant\n[RULES]\nRULE=HIGH\n[FIELD]\nNAME=Date\nTYPE=D\nRAWFIELD=1\n[FIELD]\nNAME=Time\nTYPE=T\nRAWFIELD=2\n"
                + "[FIELD]\nNAME=Temp\nTYPE=N\nDECIMALS=1\nRAWFIELD=3\nRULES=A\nUSL=F100\n");
            // Tab-separated records whose first column has the same form as the log-sheet key the
            // tests expect, e.g. "2024-01-01 11:00:00"; 50 stays under the limit and 150 breaks
            // it.
            File.WriteAllText(Path.ChangeExtension(_app, ".QWD"), "2024-01-01 10:00:00\t2024-01-01\t10:00:00\t50\n2024-01-01 11:00:00\t2024-01-01\t11:00:00\t150\n");
        }

        /// <summary>The host's own select object and repository, filled and on the last record; the queued follow-up is taken off again.</summary>
        private void CalculateAlarms(IQWAlarmClient client)
        {
            var select = new QWSelect60.QWselect { Filename = _app };
            var repository = new QwRep60.QWRepository();
            // Initialize runs first, then Refresh, reached through the _QWselect interface, fills
            // the repository passed by ref.
            select.Initialize();
            ((QWSelect60._QWselect)select).Refresh(ref repository);
            repository.CurrentRecord = repository.RecordCount;
            // The returned message id is a string; it must parse as a long for Complete to take
            // the follow-up off the queue.
            var messageId = client.CalculateAlarms(repository, select, _app, "", "test", "host");
            Assert.True(client.IsMessageInQueue(messageId), messageId);
            new QWMessageQueue().Complete(long.Parse(messageId));
        }

        [Fact]
        public void AlarmIsCalculatedListedAcknowledgedWithACommentAndItsHistoryRead()
        {
            IQWAlarmClient client = new QWAlarmClient();
            Assert.True(client.IsAlarmsEnabled());
            CalculateAlarms(client);
            var alarm = Assert.Single(client.GetActiveAlarms(_app, ""));
            // Temp is the third field, so its VariableNo is 3, and the key is the last record's
            // first column.
            Assert.Equal((3, "HIGH", "150.0", "2024-01-01 11:00:00"), (alarm.VariableNo, alarm.RuleName, alarm.LastValue, alarm.LogsheetRecordKey));

            // An unknown trigger id is reported in the returned string rather than thrown.
            Assert.Equal("Invalid trigger Id 'x'", client.Acknowledge2(_app, "x", "bob", "bob", "sensor checked"));
            Assert.Equal("OK", client.Acknowledge2(_app, alarm.AlarmTriggerId, "bob", "bob", "sensor checked"));
            Assert.Equal("OK", client.Comment(_app, alarm.AlarmTriggerId, "ann", "sensor replaced"));
            // A comment from another user does not replace the acknowledger; AcknowledgedBy still
            // names the user who acknowledged.
            Assert.Equal("bob", Assert.Single(client.GetActiveAlarms(_app, "")).AcknowledgedBy);
            // The history for variable 3 holds both the acknowledgement and the comment as
            // separate actions.
            var history = client.GetVariableAlarmHistory(_app, "", 3);
            Assert.Contains(history, h => h.ActionValue == "sensor checked" && h.AcknowledgedBy == "bob");
            Assert.Contains(history, h => h.ActionValue == "sensor replaced");
        }

        [Fact]
        public void EmailIsQueuedForTheAgent()
        {
            IQWNotificationClient client = new QWNotificationClient();
            // The returned id is completed straight away, so this test leaves nothing in the
            // queue.
            var messageId = client.SendEmailNotification("ann@example.com", "Alarm on Temp", "Too high", null);
            Assert.True(client.IsMessageInQueue(messageId));
            new QWMessageQueue().Complete(long.Parse(messageId));
        }

        [Fact]
        public void LogSheetEntryRecordedAsMovedThenPurgedTakesItsAlarmAlong()
        {
            IQWAlarmClient alarms = new QWAlarmClient();
            CalculateAlarms(alarms);
            IQWApplicationClient client = new QWApplicationClient();
            // Moves the 11:00 record to 11:30, with the new date and time given as quoted,
            // comma-separated values; an empty return means success, and the open alarm's key
            // follows the record.
            Assert.Equal("", client.RecordLogSheetEntryChange(_app, "2024-01-01 11:00:00", "E", "ann", "pc", "host", "\"2024-01-01\",\"11:30:00\""));
            Assert.Equal("2024-01-01 11:30:00", Assert.Single(alarms.GetActiveAlarms(_app, "")).LogsheetRecordKey);

            // An empty key yields both messages run together, each ending in ". ", and the
            // offending key is quoted as ''.
            Assert.Equal("Log sheet key is required. Log sheet key is not in a valid format. ''. ", client.PurgeLogSheetRecord(_app, "", null, null, null));
            Assert.Equal("", client.PurgeLogSheetRecord(_app, "2024-01-01 11:30:00", "ann", "pc", "host"));
            // Purging the record also removes its alarm from the active list.
            Assert.Empty(alarms.GetActiveAlarms(_app, ""));
        }

        [Fact]
        public void ApplicationIsBackedUpAndTwoDatabasesMerged()
        {
            IQWApplicationBackupClient client = new QWApplicationBackupClient();
            Assert.Equal("", client.BackupApplication(_app));
            // The backup goes into a QWArchive subfolder beside the application, named
            // Plant_BACKUP_ followed by a suffix.
            Assert.Single(Directory.GetFiles(Path.Combine(_dir, "QWArchive"), "Plant_BACKUP_*"));

            // Builds a SQLite file with a Batch table holding a row B<id> for each given id, so
            // that the target and the source can overlap on id 1.
            string Database(string name, params int[] ids)
            {
                var file = Path.Combine(_dir, name);
                using var connection = new SqliteConnection("Data Source=" + file);
                connection.Open();
                using var command = connection.CreateCommand();
                command.CommandText = "CREATE TABLE Batch (Id INTEGER PRIMARY KEY, Name TEXT);" + string.Concat(ids.Select(id => $"INSERT INTO Batch VALUES ({id}, 'B{id}');"));
                command.ExecuteNonQuery();
                return file;
            }
            var target = Database("target.db", 1);
            Assert.Equal("Source database does not exist.", client.MergeDatabases(target, Path.Combine(_dir, "none.db")));
            // The target holds 1 and the source holds 1 and 2; the expected "B1,B2" shows that 2
            // was added and 1 is kept once.
            Assert.Equal("", client.MergeDatabases(target, Database("source.db", 1, 2)));
            using var merged = new SqliteConnection("Data Source=" + target);
            merged.Open();
            using var count = merged.CreateCommand();
            // The inner ORDER BY Id fixes the order in which group_concat joins the names.
            count.CommandText = "SELECT group_concat(Name) FROM (SELECT Name FROM Batch ORDER BY Id)";
            Assert.Equal("B1,B2", count.ExecuteScalar());
        }

        [Fact]
        public void DocumentsAreListedAndOneRunToAFileWithTheDialogsAnswered()
        {
            var document = new QWDocument { Name = "Report", ApplicationFileName = _app, DocumentType = QWDocumentTypes.New };
            document.AddBodyElement(new QWTextElement { Name = "Intro", Text = "Last <<VALUE[Temp]>>" });
            // Publishing stores the document for the application, and GetDocuments then lists it
            // by name.
            Assert.True(new QWDocumentRepository(_app).PublishDocument(document).Success);
            IQWDocComposerClient client = new QWDocComposerClient();
            Assert.Equal(new[] { "Report" }, client.GetDocuments(_app));

            // The user takes the document offered and the file name suggested.
            EventHandler answer = (s, e) =>
            {
                // Application.Idle also fires inside a modal dialog's message loop, so every
                // visible form gets its accept button clicked; ToList copies the forms first
                // because a click can close one and change OpenForms.
                foreach (var form in Application.OpenForms.Cast<Form>().Where(f => f.Visible).ToList())
                    (form.AcceptButton as Button)?.PerformClick();
            };
            Application.Idle += answer;
            // The handler is removed in finally, so a failed run cannot leave it clicking dialogs
            // in later tests.
            try { client.RunDocument(_app, "", ""); }
            finally { Application.Idle -= answer; }
            // The output file is named after the document, followed by an underscore and a suffix,
            // in the application folder.
            Assert.Single(Directory.GetFiles(_dir, "Report_*.docx"));
        }

        [Fact]
        public void FileWatcherFlagIsSetOnceAfterTheFileChanges()
        {
            IQWFileWatcher watcher = new QWFileWatcher { FileName = _app, RefreshIntervalSeconds = 1 };
            watcher.StartWatcher();
            // Waits one interval so that a poll happens before the file changes, and no change is
            // reported yet.
            Thread.Sleep(1000);
            Assert.False(watcher.ConsumeChanged());
            // Changing only the write time is enough for the watcher to report a change.
            File.SetLastWriteTimeUtc(_app, DateTime.UtcNow.AddMinutes(1));
            // ConsumeChanged clears the flag as it reads it, so the next call returns false.
            Assert.True(SpinWait.SpinUntil(watcher.ConsumeChanged, 5000));
            Assert.False(watcher.ConsumeChanged());
            watcher.Close();
        }

        [Fact]
        public void AlarmWrittenWhileTheDatabaseIsAwayIsSignalledWhenItIsBack()
        {
            IQWAlarmClient client = new QWAlarmClient();
            CalculateAlarms(client);
            // The application's alarm database sits beside it with the .QWSDB extension.
            var database = Path.ChangeExtension(_app, ".QWSDB");
            File.Copy(database, database + ".old");
            Assert.Equal("OK", client.Acknowledge2(_app, Assert.Single(client.GetActiveAlarms(_app, "")).AlarmTriggerId, "bob", "bob", "sensor checked"));
            // Sets the acknowledged database aside as .new and puts back the copy taken before the
            // acknowledgement, so the file at the path is the older one.
            File.Move(database, database + ".new");
            File.Move(database + ".old", database);

            IQWAlarmDatabaseWatcher watcher = new QWAlarmDatabaseWatcher { DatabaseFileName = database, RefreshIntervalSeconds = 1 };
            watcher.StartWatcher();
            // With the older file in place, the watcher reports nothing for three seconds.
            Assert.False(SpinWait.SpinUntil(watcher.ConsumeChanged, 3000));
            // The database is kept away for about two polls, then the acknowledged version is
            // moved back, and that return is what the watcher must signal.
            File.Move(database, database + ".old");
            Thread.Sleep(2000);
            File.Move(database + ".new", database);
            Assert.True(SpinWait.SpinUntil(watcher.ConsumeChanged, 5000));
            watcher.Close();
        }

        [Fact]
        public void DataEntryDialogThatFailsReportsAnError()
        {
            IQWSingleVariableDataEntryDialog dialog = new QWSingleVariableDataEntryDialog();
            // A config string that cannot be read makes ShowDialog return a result with HasError
            // set instead of throwing.
            Assert.True(dialog.ShowDialog("not a config", null, null).HasError);
        }
    }
}
