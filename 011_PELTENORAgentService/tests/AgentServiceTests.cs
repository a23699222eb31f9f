/*
 * End-to-end tests of the agent worker. A fixture rewrites the machine-wide shared configuration
 * to point at a temp folder, while the agent's queue database and command folder stay in the fixed
 * machine-wide folder. Each test puts work where the worker picks it up (a queued message, a
 * domain event or a command file), then runs the worker through RunWorker until a condition holds,
 * cancels it, and checks the outcome. Tests that need to shorten retries or add many messages open
 * the SQLite queue file directly with Dapper, and remove rows they added.
 */
using System.Diagnostics;
using System.Net.Sockets;
using System.Text;
using Dapper;
using Microsoft.Data.Sqlite;
using PELTENOR.Core.Configuration.Options;
using PELTENOR.Core.Data;
using PELTENOR.Core.Features.Alarms.Tasks;
using PELTENOR.Core.Features.Notifications.Tasks;
using PELTENOR.Core.Features.Users.Events;
using PELTENOR.Core.Features.Users.Tasks;
using PELTENOR.Core.Infrastructure.Domain;
using PELTENOR.Core.Infrastructure.Messaging;
using Xunit;

namespace PELTENOR.AgentService.Tests
{
    /// <summary>
    /// A temp folder as SHAREDPATH in the machine's QW6SHARED.IQW (CommonApplicationData\Lorvilor\QW6), put back afterwards.
    /// </summary>
    public sealed class SharedFolder : IDisposable
    {
        /// <summary>
        /// Public because the tests reach the agent's queue database, cache folder and command
        /// folder here, not in the temp folder.
        /// </summary>
        public static readonly string QW6 = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Lorvilor", "QW6");
        private static readonly string IqwPath = Path.Combine(QW6, "QW6SHARED.IQW");
        private readonly string _saved;
        private readonly string _dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "qwagent" + Guid.NewGuid().ToString("N"))).FullName;

        public SharedFolder()
        {
            Directory.CreateDirectory(QW6);
            _saved = File.Exists(IqwPath) ? File.ReadAllText(IqwPath) : null;
            // Sets only SHAREDPATH; unlike the core fixture, no rules file is configured.
            File.WriteAllText(IqwPath, $"[SYSTEM]\nSHAREDPATH={_dir}\n");
        }

        public void Dispose()
        {
            if (_saved == null) File.Delete(IqwPath); else File.WriteAllText(IqwPath, _saved);
            Directory.Delete(_dir, true);
        }
    }

    public class AgentServiceTests : IClassFixture<SharedFolder>
    {
        /// <summary>
        /// The tests drop flushcache.qwa and shutdown.qwa here for the worker to act on.
        /// </summary>
        private static readonly string Commands = Path.Combine(SharedFolder.QW6, "AgentService", "Commands");

        /// <summary>Runs a worker as Main does until done holds (30 s at most), then stops it as Ctrl+C does.</summary>
        private static void RunWorker(Func<bool> done)
        {
            using var cts = new CancellationTokenSource();
            // StartAsync receives the source itself, not only its token, so the worker can also
            // cancel it, as the shutdown test checks.
            var run = Task.Run(() => new QWAgentWorker().StartAsync(cts));
            // Polls done every 100 ms at most 300 times, which gives the 30-second ceiling.
            for (var i = 0; i < 300 && !done(); i++) Thread.Sleep(100);
            cts.Cancel();
            // A stop that cancels the message in hand ends in OperationCanceledException, which Main counts as a normal exit.
            try { Assert.True(run.Wait(TimeSpan.FromSeconds(30))); }
            catch (AggregateException e) when (e.InnerException is OperationCanceledException) { }
        }

        [Fact]
        public void QueuedEmailReachesTheSmtpServer()
        {
            var listener = new TcpListener(System.Net.IPAddress.Loopback, 0);
            listener.Start();
            var port = ((System.Net.IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            var output = new StringBuilder();
            using var smtp = Process.Start(new ProcessStartInfo("python3", $"-u -m smtpd -n -c DebuggingServer 127.0.0.1:{port}") { UseShellExecute = false, RedirectStandardOutput = true });
            smtp.OutputDataReceived += (s, e) => { lock (output) output.AppendLine(e.Data); };
            smtp.BeginOutputReadLine();
            try
            {
                for (var i = 0; i < 50 && !CanConnect(port); i++) Thread.Sleep(100);
                var options = EmailServerOptions.Create();
                (options.ServerAddress, options.Port, options.Enabled, options.DefaultFromAddress) = ("127.0.0.1", port, true, "qw@example.com");
                options.Save();
                // A unique subject, so output from an earlier message cannot satisfy the check.
                var subject = "Alarm " + Guid.NewGuid().ToString("N");
                // Only queued here; sending is left to the worker.
                QWMessageQueue.Enqueue(new SendEmailTaskOptions { ToAddress = "ann@example.com", Subject = subject, TextBody = "Too high" });

                // Reads the output under the same lock the output handler uses.
                RunWorker(() => { lock (output) return output.ToString().Contains("Subject: " + subject); });
                lock (output) Assert.Contains("Subject: " + subject, output.ToString());
            }
            finally
            {
                smtp.Kill();
                smtp.WaitForExit();
            }
        }

        private static bool CanConnect(int port)
        {
            try { using (new TcpClient("127.0.0.1", port)) return true; }
            catch (SocketException) { return false; }
        }

        [Fact]
        public void LoginEventEndsAsAnAuditLogRow()
        {
            // A full GUID keeps this name from matching rows left by other tests.
            var name = "ann" + Guid.NewGuid().ToString("N");
            Assert.True(new DomainEventDispatcher().Dispatch(new AuthenticationDomainEvent(DateTime.UtcNow, "User | Basic", name, 7, false, "Bad password"), CancellationToken.None).Success);

            // Opens a new audit context on every call, so each poll queries the rows the worker
            // has committed by then.
            bool Logged()
            {
                using var db = QWDbContextFactory.CreateAuditLog(SharedConfigOptions.Create().Connections);
                return db.AuthenticationAuditLogs.Any(r => r.TargetUserName == name && r.FailureReason == "Bad password");
            }
            RunWorker(Logged);
            Assert.True(Logged());
        }

        [Fact]
        public void MessageWhoseHandlerFailsIsRetriedThenDeadLettered()
        {
            // No user name: the audit-log row breaks its NOT NULL rule, so the handler fails on every try.
            var id = QWMessageQueue.Enqueue(new PublishAuthenticationTaskOptions { AuthenticationEvent = new AuthenticationDomainEvent(DateTime.UtcNow, "User | Basic", null, null, false, "x") });
            // Opens the agent's queue database directly so rows can be changed under the worker.
            using var queue = new SqliteConnection($"Data Source={Path.Combine(SharedFolder.QW6, "QWAgentProcess.QWSDB")}");
            queue.Open();

            RunWorker(() =>
            {
                // Cuts the 30 s that each abandon waits before the retry.
                queue.Execute("UPDATE Queue SET VisibleAfterUtc = @now WHERE Id = @id AND ClaimedBy IS NULL;", new { now = DateTime.UtcNow.ToString("o"), id });
                // The message leaves the queue once it is dead-lettered, which ends the run.
                return !new QWMessageQueue().IsMessageInQueue(id);
            });
            // The dead-letter row records four attempts, the same count after which the core queue
            // test sees its failing message removed.
            Assert.Equal(4, queue.ExecuteScalar<int>("SELECT Attempts FROM QueueDeadLetter WHERE Id = @id;", new { id }));
        }

        [Fact]
        public void WorkerStopsWhileMessagesForTheSTAThreadAreStillQueued()
        {
            // Alarm cleanups run on the STA thread; with the file missing each is done at once, so a thousand keep the worker busy there.
            var missing = new Dictionary<string, string> { ["ApplicationFilePath"] = "missing" + Guid.NewGuid().ToString("N") + ".QWT" };
            var first = new QWMessageQueue().Enqueue(CleanupInvalidAlarmTriggersQWMessage.TopicKey, missing);
            using var queue = new SqliteConnection($"Data Source={Path.Combine(SharedFolder.QW6, "QWAgentProcess.QWSDB")}");
            queue.Open();
            // Dapper runs the insert once for each of the 999 parameter objects, giving 1000
            // identical messages in one transaction.
            using (var tx = queue.BeginTransaction())
            {
                queue.Execute("INSERT INTO Queue(Topic, Payload, EnqueuedUtc, VisibleAfterUtc) SELECT Topic, Payload, EnqueuedUtc, VisibleAfterUtc FROM Queue WHERE Id = @first;", Enumerable.Repeat(new { first }, 999), tx);
                tx.Commit();
            }
            try
            {
                // Stops as soon as the first message is gone, long before all the copies can
                // finish.
                RunWorker(() => !new QWMessageQueue().IsMessageInQueue(first));
                // At least one cleanup is still queued, so the worker stopped without draining the
                // topic.
                Assert.True(new QWMessageQueue().IsMessageInQueue(CleanupInvalidAlarmTriggersQWMessage.TopicKey, missing));
            }
            finally
            {
                // The copies have ids above the first, so this clears every cleanup this test
                // added, whatever was left unprocessed.
                queue.Execute("DELETE FROM Queue WHERE Id >= @first AND Topic = @t;", new { first, t = CleanupInvalidAlarmTriggersQWMessage.TopicKey });
            }
        }

        [Fact]
        public void FlushCacheCommandEmptiesTheCacheFolder()
        {
            // A cache file is created in the machine-wide cache folder for the flush command to
            // remove.
            var cached = Path.Combine(Directory.CreateDirectory(Path.Combine(SharedFolder.QW6, "cache")).FullName, "Plant.QWT.cache");
            File.WriteAllText(cached, "x");
            Directory.CreateDirectory(Commands);
            File.WriteAllText(Path.Combine(Commands, "flushcache.qwa"), "");

            // Done when the cache file is gone and the worker has also deleted the command file.
            RunWorker(() => !File.Exists(cached) && !File.Exists(Path.Combine(Commands, "flushcache.qwa")));
            Assert.False(File.Exists(cached));
        }

        [Fact]
        public void ShutdownCommandStopsTheWorker()
        {
            // Runs the worker directly, without RunWorker, because the command file alone must
            // stop it.
            using var cts = new CancellationTokenSource();
            var run = Task.Run(() => new QWAgentWorker().StartAsync(cts));
            // Gives the worker a second to start before the command file appears.
            Thread.Sleep(1000);
            File.WriteAllText(Path.Combine(Commands, "shutdown.qwa"), "");

            Assert.True(run.Wait(TimeSpan.FromSeconds(30)));
            // The worker stops by cancelling the source it was given.
            Assert.True(cts.IsCancellationRequested);
            // The monitor deletes the command file after the command, so the worker may stop first.
            Assert.True(SpinWait.SpinUntil(() => !File.Exists(Path.Combine(Commands, "shutdown.qwa")), TimeSpan.FromSeconds(5)));
        }
    }
}
