/*
 * Integration tests that run the core library against real files and databases. The SharedFolder
 * fixture rewrites the machine-wide shared configuration so that it points at a new temp folder,
 * and restores the configuration when the class finishes; the first test checks that the main
 * connection string then lands in that folder. Each test sets up its own input (rule and
 * application files, database rows, CSV files, queue messages or a local SMTP server), runs a
 * command, query or handler, and checks the stored or returned result. Where the agent service
 * would normally process queued messages, RunQueued drains the topic in-process. All tests share
 * one fixture, so state written by one test stays visible to later ones; tests use GUID-based
 * names or separate files to keep their rows apart.
 */
using System.Diagnostics;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using Dapper;
using Microsoft.Data.Sqlite;
using PELTENOR.Core.Configuration.Options;
using PELTENOR.Core.Data;
using PELTENOR.Core.Features.Alarms.Commands;
using PELTENOR.Core.Features.Alarms.Queries;
using PELTENOR.Core.Features.Alarms.Tasks;
using PELTENOR.Core.Features.Applications.Tasks;
using PELTENOR.Core.Features.AuditLogs.Queries;
using PELTENOR.Core.Features.Notifications.Tasks;
using PELTENOR.Core.Features.Users.Commands;
using PELTENOR.Core.Features.Users.Events;
using PELTENOR.Core.Features.Users.Tasks;
using PELTENOR.Core.Infrastructure.Data;
using PELTENOR.Core.Infrastructure.Domain;
using PELTENOR.Core.Infrastructure.Messaging;
using PELTENOR.Data;
using PELTENOR.Data.AuditLogModels;
using PELTENOR.Data.Models;
using Xunit;

namespace PELTENOR.Core.Tests
{
    /// <summary>
    /// A temp folder as SHAREDPATH in the machine's QW6SHARED.IQW (CommonApplicationData\Lorvilor\QW6), put back afterwards.
    /// </summary>
    public sealed class SharedFolder : IDisposable
    {
        public static readonly string IqwPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Lorvilor", "QW6", "QW6SHARED.IQW");
        /// <summary>
        /// Holds the previous content of the configuration file, or null if none existed; Dispose
        /// uses null to delete the file rather than restore it.
        /// </summary>
        private readonly string _saved;
        /// <summary>
        /// The GUID in "N" form (hex digits, no hyphens) makes the folder unique; the field
        /// initializer runs before the constructor writes this path into the configuration.
        /// </summary>
        public readonly string Dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "qwcore" + Guid.NewGuid().ToString("N"))).FullName;

        public SharedFolder()
        {
            // The configuration's folder may not exist yet; CreateDirectory does nothing when it
            // already does.
            Directory.CreateDirectory(Path.GetDirectoryName(IqwPath));
            _saved = File.Exists(IqwPath) ? File.ReadAllText(IqwPath) : null;
            // Points SHAREDPATH and the rules file into the temp folder; the alarm and watch tests
            // write QWRULES.IQW there.
            File.WriteAllText(IqwPath, $"[SYSTEM]\nSHAREDPATH={Dir}\nRULESFILE={Path.Combine(Dir, "QWRULES.IQW")}\n");
        }

        public void Dispose()
        {
            if (_saved == null) File.Delete(IqwPath); else File.WriteAllText(IqwPath, _saved);
            // Removes the whole temp tree recursively, including the databases the tests created
            // in it.
            Directory.Delete(Dir, true);
        }
    }

    /// <summary>
    /// IClassFixture gives every test in this class the same SharedFolder instance, created before
    /// the first test and disposed after the last.
    /// </summary>
    public class CoreTests : IClassFixture<SharedFolder>
    {
        private readonly SharedFolder _shared;

        public CoreTests(SharedFolder shared) => _shared = shared;

        /// <summary>Does the agent's part: runs every queued message of the topic through its handler.</summary>
        private static void RunQueued(string topic, Func<IQWMessageHandler> handler)
        {
            var queue = new QWMessageQueue("test");
            // The property pattern binds each non-null message; the loop ends when Dequeue returns
            // nothing for the topic.
            while (queue.Dequeue(topic, TimeSpan.FromMinutes(1)) is { } message)
            {
                // A fresh handler per message, because each handler is loaded with a single
                // payload.
                var h = handler();
                // The && runs TryHandle only if TryLoad succeeded; on failure the handler's
                // LastErrorMessage becomes the assertion message.
                Assert.True(h.TryLoad((int)message.Id, topic, message.JsonPayload) && h.TryHandle(), h.LastErrorMessage);
                // Reached only after a successful handle; a failed assertion throws first, so that
                // message is never completed.
                queue.Complete(message.Id);
            }
        }

        /// <summary>
        /// Asserts success and shows the operation's own message when it fails.
        /// </summary>
        private static void Ok(PELTENOR.Shared.OperationResult result) => Assert.True(result.Success, result.Message);

        /// <summary>
        /// One Equals filter plus one ascending sort, the request shape every audit-log query here
        /// uses.
        /// </summary>
        private static AuditLogQueryRequest Request(string field, string value, string sort) => new AuditLogQueryRequest
        {
            Filters = [new AuditLogFilterDescriptor { Field = field, Operator = AuditLogFilterOperator.Equals, Value = value }],
            Sorts = [new AuditLogSortDescriptor { Field = sort, Direction = AuditLogSortDirection.Ascending }]
        };

        [Fact]
        public void OptionsComeFromTheSharedFileAndTheSettingsTable()
        {
            var connections = SharedConfigOptions.Create().Connections;
            Assert.Equal("Data Source=" + Path.Combine(_shared.Dir, "QWDATA.QWSDB"), connections.QWDb);
            // The fixture's file names no audit database type, and the test expects MsAccess in
            // that case.
            Assert.Equal(QWDbType.MsAccess, connections.AuditDbType);

            var options = GlobalOptions.Create();
            // A fresh Settings table starts with CellEditMode off.
            Assert.False(options.CellEditMode);
            options.CellEditMode = true;
            options.Save();
            // The getter is static, so it reads the saved value from storage, not from the options
            // instance.
            Assert.True(GlobalOptions.GetBoolOptionValue("CellEditMode"));
            Assert.True(File.Exists(Path.Combine(_shared.Dir, "QWDATA.QWSDB")));
        }

        [Fact]
        public void OptimizeKeepsASettingWrittenUnderTheLockWhileItRuns()
        {
            // Saving first means the database and its Settings table exist before optimisation
            // starts.
            GlobalOptions.Create().Save();
            // Parsed so that DataSource gives the database file path used for the lock and the
            // writer.
            var db = new SqliteConnectionStringBuilder(SharedConfigOptions.Create().Connections.QWDb);
            var archive = Path.Combine(_shared.Dir, "Archive");
            // Optimisation runs on a pool thread so that this thread can write while it is
            // running.
            var optimize = Task.Run(() => new OptimizeSecurityDBCommand().Execute());
            // Another writer takes the database lock as soon as the backup has begun, and writes a setting.
            while (!optimize.IsCompleted && !(Directory.Exists(archive) && Directory.GetFiles(archive).Length > 0)) Thread.Sleep(1);
            // Takes the lock file the initializer names for this database, waiting at most a
            // minute and retrying every 5 ms, then inserts a probe setting while holding it.
            using (DbExclusiveFileLock.Acquire(SqliteQWDbContextInitializer.GetDatabaseLockFilePath(db, null), TimeSpan.FromMinutes(1), TimeSpan.FromMilliseconds(5)))
                Ok(SQLiteWriter.ExecuteWrite(db.DataSource, (c, t, s) => c.Execute("INSERT INTO Settings (Name, Value) VALUES (@name, '1')", new { name = "Optimize.Probe" }, t)));
            // Result blocks until optimisation has finished and must report success.
            Ok(optimize.Result);
            using var conn = new SqliteConnection(db.ConnectionString);
            // The probe row written during optimisation is still in the database afterwards.
            Assert.Equal("1", conn.ExecuteScalar<string>("SELECT Value FROM Settings WHERE Name = @name", new { name = "Optimize.Probe" }));
        }

        [Fact]
        public void AlarmRaisedByARuleIsAcknowledgedCommentedAndPurged()
        {
            // A logsheet (variables 1 and 2 its date and time) with Temp, USL fixed at 100 and rule HIGH (a point above
            // the USL) on it; the last record breaks it.
            var app = Path.Combine(_shared.Dir, "Plant.QWT");
            File.WriteAllText(Path.Combine(_shared.Dir, "QWRULES.IQW"), "[RULE]\nCODE=HIGH\nCOND=>\nMIN=1\nMAX=1\nZONE=USL\n");
            File.WriteAllText(app, "[GENERAL]\nTITLE=Plant\n[RULES]\nRULE=HIGH\n[FIELD]\nNAME=Date\nTYPE=D\nRAWFIELD=1\n[FIELD]\nNAME=Time\nTYPE=T\nRAWFIELD=2\n"
                + "[FIELD]\nNAME=Temp\nTYPE=N\nDECIMALS=1\nRAWFIELD=3\nRULES=A\nUSL=F100\n");
            // Each line holds a record key and then the date, time and Temp fields, separated by
            // tabs; only the second record's 150 is above the USL of 100, so exactly one alarm is
            // expected.
            File.WriteAllText(Path.ChangeExtension(app, ".QWD"), "2024-01-01 10:00:00\t2024-01-01\t10:00:00\t50\n2024-01-01 11:00:00\t2024-01-01\t11:00:00\t150\n");

            Ok(new CalculateAlarmsForViewCommand(app).Execute(new CalculateAlarmsForViewCommand.Options { Source = "ann", Reason = "test" }));
            var alarm = Assert.Single(new GetCurrentAlarmsQuery(app).Get(""));
            // Temp is raw field 3, and DECIMALS=1 formats 150 as "150.0"; the record key is the
            // second record's timestamp.
            Assert.Equal((3, "HIGH", "150.0", new DateTime(2024, 1, 1, 11, 0, 0)), (alarm.VariableNo, alarm.RuleName, alarm.LastValue, alarm.LogsheetRecordKey));

            // The trigger id from the current alarm is the handle for acknowledging, commenting
            // and purging.
            Ok(new AcknowledgeAlarmCommand(app).Execute(new AcknowledgeAlarmCommand.Options { AlarmTriggerId = alarm.AlarmTriggerId, CreatedBy = "bob", AcknowledgedBy = "bob" }));
            Ok(new CommentOnAlarmCommand(app).Execute(new CommentOnAlarmCommand.Options { AlarmTriggerId = alarm.AlarmTriggerId, CommentBy = "bob", Comment = "sensor checked" }));
            var history = new GetVariableAlarmHistoryQuery(app).GetForVariable(new GetVariableAlarmHistoryForVariableRequest("", 3));
            // The comment and the acknowledgement both appear in the variable's alarm history.
            Assert.Contains(history, h => h.ActionValue == "sensor checked" && h.AcknowledgedBy == "bob");
            // The acknowledgement also shows on the alarm that is still current.
            Assert.Equal("bob", Assert.Single(new GetCurrentAlarmsQuery(app).Get("")).AcknowledgedBy);

            Ok(new PurgeAlarmCommand(app).Execute(new PurgeAlarmCommand.Options { AlarmTriggerIds = [alarm.AlarmTriggerId] }));
            // Purging removes the current alarm as well as its history.
            Assert.Empty(new GetCurrentAlarmsQuery(app).Get(""));
            Assert.Empty(new GetVariableAlarmHistoryQuery(app).GetForVariable(new GetVariableAlarmHistoryForVariableRequest("", 3)));
        }

        [Fact]
        public void RulesFileSavedByRenamingTheOldOneAwayIsStillWatched()
        {
            // The application sits outside the temp folder, which the watch service skips.
            var dir = Directory.CreateDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "watch" + Guid.NewGuid().ToString("N"))).FullName;
            var app = Path.Combine(dir, "Plant.QWT");
            // The rules file lives in the shared folder, while the application lives in the
            // watched folder.
            var rules = Path.Combine(_shared.Dir, "QWRULES.IQW");
            File.WriteAllText(app, "[GENERAL]\nTITLE=Plant\n");
            File.WriteAllText(rules, "[RULE]\nCODE=HIGH\nCOND=>\nMIN=1\nMAX=1\nZONE=USL\n");
            try
            {
                // Wait blocks until the task that starts watching has completed, so the service
                // instance exists before the next step.
                new WatchApplicationTask(new WatchApplicationTaskOptions { ApplicationFilePath = app }).Execute().Wait();
                // An editor's save: the old file is renamed to a backup name and the new one written at its path. Mono
                // reports no renames, so the service is handed the one Windows reports.
                var service = typeof(WatchApplicationTask).Assembly.GetType("PELTENOR.Core.Features.Applications.Tasks.ApplicationWatchService");
                service.GetMethod("OnRenamed", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(service.GetProperty("Instance", BindingFlags.Static | BindingFlags.NonPublic).GetValue(null),
                    [null, new RenamedEventArgs(WatcherChangeTypes.Renamed, _shared.Dir, "QWRULES.IQW.bak", "QWRULES.IQW")]);
                // The new rules (MAX now 2) are written back at the original path, and the watcher
                // must react to that change.
                File.WriteAllText(rules, "[RULE]\nCODE=HIGH\nCOND=>\nMIN=1\nMAX=2\nZONE=USL\n");
                // The cleanup message is looked up by this exact payload.
                var cleanup = new Dictionary<string, string> { ["ApplicationFilePath"] = app };
                // Polls up to 50 times at 100 ms, about five seconds, for the cleanup message that
                // the rules change should enqueue.
                for (var i = 0; i < 50 && !new QWMessageQueue().IsMessageInQueue(CleanupInvalidAlarmTriggersQWMessage.TopicKey, cleanup); i++) Thread.Sleep(100);
                Assert.True(new QWMessageQueue().IsMessageInQueue(CleanupInvalidAlarmTriggersQWMessage.TopicKey, cleanup));
            }
            finally
            {
                // The folder sits under the test binaries, outside the fixture's temp tree, so
                // this test removes it itself.
                Directory.Delete(dir, true);
            }
        }

        [Fact]
        public void LoginAndUserChangesReachTheAuditLogsThroughEventsAndQueue()
        {
            // Eight hex characters of a GUID give a name that no earlier row matches.
            var name = "ann" + Guid.NewGuid().ToString("N").Substring(0, 8);
            // Dispatch succeeds before any audit row exists; the row appears only after RunQueued
            // has processed the authentication topic.
            Assert.True(new DomainEventDispatcher().Dispatch(new AuthenticationDomainEvent(DateTime.UtcNow, "User | Basic", name, 7, false, "Bad password"), CancellationToken.None).Success);
            using (var db = QWDbContextFactory.Create(SharedConfigOptions.Create().Connections))
            {
                // Adding the user through the main database context is the change expected to
                // reach the user audit log after its topic is drained.
                db.Users.Add(new User { UserName = name, FullName = "Ann" });
                db.SaveChanges();
            }
            RunQueued(PublishAuthenticationQWMessage.TopicKey, () => new PublishAuthenticationQWMessage());
            RunQueued(PublishUserChangesQWMessage.TopicKey, () => new PublishUserChangesQWMessage());

            // Exactly one row for this name, and it carries the failure reason from the event.
            Assert.Equal("Bad password", Assert.Single(new GetAuthenticationAuditLogsQuery().Get(Request("TargetUserName", name, "OccurredAtUtc")).Rows).FailureReason);
            var changes = new GetUserAuditLogsQuery().Get(Request("TargetUserName", name, "FieldName")).Rows;
            // Re-sorting the same field names with ordinal comparison must give the same order,
            // which shows the ascending sort was applied.
            Assert.Equal(changes.Select(r => r.FieldName).OrderBy(f => f, StringComparer.Ordinal), changes.Select(r => r.FieldName));
            Assert.Contains(changes, r => r.NewValue == "Ann");
        }

        [Fact]
        public void DocumentAuditLogsAreFilteredAndSorted()
        {
            var documentId = Guid.NewGuid();
            using (var db = QWDbContextFactory.CreateAuditLog(SharedConfigOptions.Create().Connections))
            {
                // B is inserted before A, so the result order A, B comes from the sort and not
                // from insertion order.
                foreach (var name in new[] { "B", "A" })
                {
                    db.DocumentAuditLogs.Add(new DocumentAuditLog { DocumentId = documentId, SourceDocumentName = name, ChangeType = "Added", ActorUserName = "ann", Source = "t", Application = "Plant.QWT", DocumentEntity = "Definition" });
                    db.DocumentRunAuditLogs.Add(new DocumentRunAuditLog { DocumentId = documentId, SourceDocumentName = name, ActorUserName = "ann", Source = "t", Application = "Plant.QWT" });
                }
                // A row under another document id, which the DocumentId filter must leave out.
                db.DocumentAuditLogs.Add(new DocumentAuditLog { DocumentId = Guid.NewGuid(), SourceDocumentName = "C", ChangeType = "Added", ActorUserName = "ann", Source = "t", Application = "Plant.QWT", DocumentEntity = "Definition" });
                db.SaveChanges();
            }
            Assert.Equal(["A", "B"], new GetDocumentAuditLogsQuery().Get(Request("DocumentId", documentId.ToString(), "SourceDocumentName")).Rows.Select(r => r.SourceDocumentName));
            // The run audit table gets the same filter and sort through its own query.
            Assert.Equal(["A", "B"], new GetDocumentRunAuditLogsQuery().Get(Request("DocumentId", documentId.ToString(), "SourceDocumentName")).Rows.Select(r => r.SourceDocumentName));
        }

        [Fact]
        public void UsersExportedToCsvAreImportedBack()
        {
            var file = Path.Combine(_shared.Dir, "users.csv");
            var users = new[] { new CSVImportUser { UserName = "ann", IsAdmin = true, PasswordExpiryDate = new DateTime(2030, 1, 2) } };
            // The export writes the given users to the file, and the import below reads that same
            // file.
            Ok(new CSVUserExportCommand().Execute(new CSVUserExportCommand.Options { Filename = file, Users = users }));

            var import = new CSVUserImportCommand();
            Ok(import.Execute(new CSVUserImportCommand.Options { Filename = file }));
            var user = Assert.Single(import.ImportedUsers);
            // The round trip keeps the name, the admin flag and the expiry date.
            Assert.Equal(("ann", true, new DateTime(2030, 1, 2)), (user.UserName, user.IsAdmin, user.PasswordExpiryDate));
        }

        [Fact]
        public void CsvImportFailsOnABadRowAndKeepsTheRowsBefore()
        {
            var file = Path.Combine(_shared.Dir, "bad.csv");
            // A header and two rows; the date on the second row cannot be parsed.
            File.WriteAllText(file, "UserName,IsAdmin,PasswordExpiryDate\nann,YES,2030-01-02\nbob,NO,not a date\n");
            var import = new CSVUserImportCommand();
            Assert.False(import.Execute(new CSVUserImportCommand.Options { Filename = file }).Success);
            // The import fails on the bad row but keeps the row it had already read.
            Assert.Equal("ann", Assert.Single(import.ImportedUsers).UserName);
        }

        [Fact]
        public void QueueCompletesMessagesAndDeadLettersOnesThatKeepFailing()
        {
            // A fresh topic per run keeps other tests' messages out of these dequeues.
            var topic = "test." + Guid.NewGuid().ToString("N");
            var queue = new QWMessageQueue("test");
            var done = queue.Enqueue(topic, "{\"n\":1}");
            var failing = queue.Enqueue(topic, "{\"n\":2}");

            // The first dequeue returns the first message enqueued.
            Assert.Equal(done, queue.Dequeue(topic, TimeSpan.FromMinutes(1)).Value.Id);
            queue.Complete(done);
            // Four dequeue-and-abandon rounds with no delay; after the fourth the message no
            // longer comes back, so the next dequeue returns null.
            for (var attempt = 1; attempt <= 4; attempt++)
            {
                Assert.Equal(failing, queue.Dequeue(topic, TimeSpan.FromMinutes(1)).Value.Id);
                queue.Abandon(failing, TimeSpan.Zero, "boom");
            }
            Assert.Null(queue.Dequeue(topic, TimeSpan.FromMinutes(1)));
            // Neither id is left in the queue: one was completed and the other was dead-lettered.
            Assert.False(queue.IsMessageInQueue(done) || queue.IsMessageInQueue(failing));
        }

        [Fact]
        public void EmailIsSentToTheConfiguredSmtpServer()
        {
            // Binding to port 0 lets the operating system pick a free port; the listener is
            // stopped at once so the SMTP process can bind that port.
            var listener = new TcpListener(System.Net.IPAddress.Loopback, 0);
            listener.Start();
            var port = ((System.Net.IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            var output = new StringBuilder();
            // Python's smtpd DebuggingServer prints every message it receives to standard output,
            // which is redirected and read here.
            using var smtp = Process.Start(new ProcessStartInfo("python3", $"-u -m smtpd -n -c DebuggingServer 127.0.0.1:{port}") { UseShellExecute = false, RedirectStandardOutput = true });
            // Output lines arrive on another thread, so appends and reads share the lock on
            // output.
            smtp.OutputDataReceived += (s, e) => { lock (output) output.AppendLine(e.Data); };
            smtp.BeginOutputReadLine();
            try
            {
                // Waits up to about five seconds for the server to accept connections.
                for (var i = 0; i < 50 && !CanConnect(port); i++) Thread.Sleep(100);
                var options = EmailServerOptions.Create();
                (options.ServerAddress, options.Port, options.Enabled, options.DefaultFromAddress) = ("127.0.0.1", port, true, "qw@example.com");
                // The saved options point the notification channel at the local server.
                options.Save();

                // Send returns true when the server accepted the message.
                Assert.True(new EmailNotificationChannel().Send(new EmailNotificationMessage { ToAddress = "ann@example.com", Subject = "Alarm on Temp", TextBody = "Too high" }));
            }
            finally
            {
                smtp.Kill();
                // Waiting for exit means no more output arrives before the check below.
                smtp.WaitForExit();
            }
            // The server's printout contains the message's Subject header.
            Assert.Contains("Subject: Alarm on Temp", output.ToString());
        }

        [Fact]
        public void AlarmValuesAreEncodedInTheHtmlBodyOnly()
        {
            var violation = new RulesViolationNotificationOptions { VariableName = "Temp_A&B", Value = "<0.5" };
            var acknowledged = new AlarmAcknowledgedNotificationOptions { VariableName = "Temp_A&B", Value = "<0.5" };
            // With the flag true, the underscore in the name becomes a space and & and < are
            // HTML-encoded; both notification option types give the same result.
            Assert.Equal("Temp A&amp;B &lt;0.5", violation.ParseNotificationText("%VARIABLE% %VALUE%", true));
            Assert.Equal("Temp A&amp;B &lt;0.5", acknowledged.ParseNotificationText("%VARIABLE% %VALUE%", true));
            // Without the flag, the same text keeps & and < unencoded, and the underscore still
            // becomes a space.
            Assert.Equal("Temp A&B <0.5", acknowledged.ParseNotificationText("%VARIABLE% %VALUE%"));
        }

        private static bool CanConnect(int port)
        {
            // Returns true once a TCP connection opens; a refused connection throws
            // SocketException, which becomes false.
            try { using (new TcpClient("127.0.0.1", port)) return true; }
            catch (SocketException) { return false; }
        }
    }
}
