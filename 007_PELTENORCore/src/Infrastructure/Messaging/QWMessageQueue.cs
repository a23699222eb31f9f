using Dapper;
using Microsoft.Data.Sqlite;
using QW.Logging;
using PELTENOR.Shared;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Text.Json;
using System.Text.RegularExpressions;

namespace PELTENOR.Core.Infrastructure.Messaging
{
    /// <summary>
    /// File-backed queue over a shared SQLite database; each call opens its own connection, so
    /// instances share no state except the schema flag and worker id.
    /// </summary>
    public sealed class QWMessageQueue
    {
        // ----------------------------------------------------------------
        // Fields and properties
        // ----------------------------------------------------------------
        private const int ATTEMPT_DLQ_THRESHOLD = 3; // Maximum attempts before moving to dead-letter queue
        /// <summary>
        /// Shared by all instances; only logs, holds no queue state.
        /// </summary>
        private static readonly QWLogger _logger = new QWLogger(typeof(QWMessageQueue));
        /// <summary>
        /// Per instance only, so every new instance (including the one the static Enqueue creates)
        /// runs the schema bootstrap once more; the DDL is idempotent so repeats are harmless.
        /// </summary>
        private bool _createdEnsured = false;
        /// <summary>
        /// Built once in the constructor; every instance points at the same machine-wide database
        /// file.
        /// </summary>
        private readonly string _connectionString;
        /// <summary>
        /// Stamped into ClaimedBy, CompletedBy and LastAttemptBy; claim lookup in Dequeue matches
        /// on it, so it must stay stable for the life of a lease.
        /// </summary>
        private string _workerId; // Private field for the worker ID
        private readonly JsonSerializerOptions _jsonOptions = new JsonSerializerOptions
        {
            WriteIndented = false
        };
        /// <summary>
        /// Attribute names are spliced into a JSON path, so only plain identifiers are accepted;
        /// values always travel as parameters.
        /// </summary>
        private static readonly Regex PayloadAttributeNameRegex =
             new Regex( // Regex to validate payload attribute names in IsMessageInQueue filters
                pattern: @"^[A-Za-z_][A-Za-z0-9_]*$",
                options: RegexOptions.Compiled);
        /// <summary>
        /// Resolved on first read and then cached, so a blank id passed to the constructor never
        /// reaches the database.
        /// </summary>
        public string WorkerId
        {
            // Lazy initialization: if WorkerId is not set, use the current process's qualified user name
            get => string.IsNullOrWhiteSpace(_workerId)
                    ? (_workerId = SecurityUtils.GetQualifiedUserName(null, null))
                    : _workerId;
        }

        /// <summary>
        /// Constructor for QWMessageQueue. Initializes the connection string and worker ID.
        /// </summary>
        public QWMessageQueue(string workerId = null)
        {
            // CommonApplicationData is machine-wide, so producers and the agent running under
            // different accounts reach the same file.
            var folderPath = Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                "Lorvilor",
                "QW6");

            // Cache=Shared lets connections in one process share a cache; the path is quoted so
            // folders with spaces still parse. Path.Combine: SQLite opens the path itself, past Mono's backslash mapping.
            _connectionString = $"Data Source='{Path.Combine(folderPath, "QWAgentProcess.QWSDB")}';Cache=Shared";

            // Null or blank is allowed here; WorkerId fills it in lazily.
            _workerId = workerId; // worker can be null if not specified
        }
        // ----------------------------------------------------------------
        // Static helpers
        // ----------------------------------------------------------------
        public static long Enqueue<T>(T messagePayload)
        {
            // A null payload is silently ignored and reported as id 0, which no real row gets
            // since AUTOINCREMENT starts at 1.
            if (messagePayload == null)
                return 0;

            // Use the Topic property defined on T (must exist)
            var topicProperty = typeof(T).GetProperty("Topic", typeof(string));
            // Topic is found by reflection on the static type T, so a Topic declared only on a
            // derived runtime type is not seen.
            if (topicProperty == null || !topicProperty.CanRead)
                throw new InvalidOperationException(
                    $"Type {typeof(T).Name} must have a readable string property named 'Topic'.");

            // Topic is read before serializing so a bad topic fails fast without touching the
            // database.
            var topicValue = (string)topicProperty.GetValue(messagePayload);
            if (string.IsNullOrWhiteSpace(topicValue))
                throw new InvalidOperationException(
                    "Topic property cannot be null or empty.");

            // Serialize the payload to JSON
            var jsonPayload = JsonSerializer.Serialize(messagePayload, new JsonSerializerOptions
            {
                WriteIndented = false
            });
            // Create an instance of QWMessageQueue and enqueue the user message
            var queue = new QWMessageQueue();
            // Uses a fresh instance, so WorkerId falls back to the current user and the schema
            // check runs again.
            return queue.Enqueue(topicValue, jsonPayload);
        }
        // ----------------------------------------------------------------
        // Schema bootstrap
        // ----------------------------------------------------------------
        public void EnsureCreated()
        {
            if (_createdEnsured)
                return;

            // WAL mode persists in the database file, but busy_timeout and synchronous apply only
            // to this connection and are not carried to later ones.
            using var conn = new SqliteConnection(_connectionString);
            conn.Open();

            // Enable WAL for concurrent readers + writer, reasonably safe durability
            conn.Execute("PRAGMA journal_mode=WAL;");
            // NORMAL with WAL may lose the last commits on power loss but not corrupt the file.
            conn.Execute("PRAGMA synchronous=NORMAL;");
            // Waits up to 5 s on a locked database before raising SQLITE_BUSY.
            conn.Execute("PRAGMA busy_timeout=5000;");

            // Timestamps are stored as round-trip ("o") UTC text; claim and visibility checks
            // compare them as strings, which only orders correctly while every writer uses that
            // same fixed-width format.
            conn.Execute(@"
                    CREATE TABLE IF NOT EXISTS Queue (
                        Id                INTEGER PRIMARY KEY AUTOINCREMENT,
                        Topic             TEXT NOT NULL,
                        Payload           TEXT NOT NULL,          
                        EnqueuedUtc       TEXT NOT NULL,
                        VisibleAfterUtc   TEXT NOT NULL,
                        Attempts          INTEGER NOT NULL DEFAULT 0,
                        ClaimedBy         TEXT NULL,
                        ClaimedUntilUtc   TEXT NULL
                    );
                    CREATE INDEX IF NOT EXISTS IX_Queue_Visible ON Queue(Topic, VisibleAfterUtc);
                    CREATE INDEX IF NOT EXISTS IX_Queue_Claim   ON Queue(ClaimedBy, ClaimedUntilUtc);
                    ");
            // Id is not a key here, so the same queue Id can appear more than once; trimming in
            // Complete goes by rowid.
            conn.Execute(@"
                    CREATE TABLE IF NOT EXISTS QueueHistory (
                        Id                INTEGER,
                        Topic             TEXT NOT NULL,
                        Payload           TEXT NOT NULL,          
                        Attempts          INTEGER NOT NULL DEFAULT 0,
                        EnqueuedUtc       TEXT NOT NULL,
                        CompletedBy       TEXT NULL,
                        CompletedAtUtc    TEXT NOT NULL
                    );");
            // Rows are copied here without removing them from Queue; Abandon calls Complete
            // afterwards to delete them.
            conn.Execute(@"
                    CREATE TABLE IF NOT EXISTS QueueDeadLetter (
                        Id                INTEGER,
                        Topic             TEXT NOT NULL,
                        Payload           TEXT NOT NULL,          
                        Attempts          INTEGER NOT NULL DEFAULT 0,
                        DeadLetteredAtUtc TEXT NOT NULL,
                        LastAttemptBy     TEXT NULL,
                        LastAttemptAtUtc  TEXT NULL,
                        LastError         TEXT NULL
                    );");
            // Set only after all DDL succeeded.
            _createdEnsured = true;
        }
        /// <summary>
        /// Rewrites the payload whether or not the row is currently claimed; returns false when the
        /// id no longer exists.
        /// </summary>
        public bool UpdatePayload(int messageId, string jsonPayload)
        {
            // Schema check comes first so a fresh database reports "not found" instead of "no such
            // table".
            EnsureCreated();
            using var conn = new SqliteConnection(_connectionString);
            conn.Open();

            var rowsAffected = conn.Execute(@"UPDATE Queue
                    SET Payload = @jsonPayload
                    WHERE Id = @messageId;",
                            new { jsonPayload, messageId });
            // A missing row is logged but not thrown, so callers decide from the return value.
            if (rowsAffected == 0)
            {
                _logger.LogWarning(
                "[{name}] No message with Id {messageId} found to update payload.",
                nameof(UpdatePayload),
                messageId);
            }
            return rowsAffected > 0;
        }
        // ----------------------------------------------------------------
        // Producer
        // ----------------------------------------------------------------
        public long Enqueue(string topic, string jsonPayload) // Enqueue a new message for the specified queue with the given payload
        {
            // An empty topic passes this check; only null is rejected.
            if (topic == null)
                throw new ArgumentNullException(nameof(topic));

            if (jsonPayload == null)
                throw new ArgumentNullException(nameof(jsonPayload));

            // Insert happens before the agent is poked so the agent finds the row when it starts.
            EnsureCreated();
            long id;
            using (var conn = new SqliteConnection(_connectionString))
            {
                conn.Open();
                // VisibleAfterUtc equals EnqueuedUtc, so the message is claimable immediately.
                var now = DateTime.UtcNow.ToString("o");
                // Insert and last_insert_rowid must share this connection; rowid is per
                // connection.
                conn.Execute(@"INSERT INTO Queue(Topic, Payload, EnqueuedUtc, VisibleAfterUtc) VALUES (@t, @p, @now, @now);", new { t = topic, p = jsonPayload, now });
                // The id is read before the agent is poked, so it is returned even if starting the
                // agent fails.
                id = conn.ExecuteScalar<long>("SELECT last_insert_rowid();");
            }

            // Poke the dispatcher service without hard dependency
            if (!QWMessageHandlerServiceBootstrap.TryEnsureAvailable(TimeSpan.FromSeconds(10)))
            {
                // Failure is only logged; the message stays queued and the id is still returned.
                _logger.LogError("Failed to ensure message handler service is running after enqueuing message to topic '{topic}'", topic);
            }

            return id;
        }
        /// <summary>
        /// Unlike the static overload, the topic is explicit here and a null message serializes to
        /// JSON null instead of being skipped.
        /// </summary>
        public long Enqueue<T>(string topic, T message)
        {
            var jsonPayload = JsonSerializer.Serialize(message, _jsonOptions);
            return Enqueue(topic, jsonPayload);
        }

        // ----------------------------------------------------------------
        // Consumer
        // ----------------------------------------------------------------
        /// <summary>
        /// Claims the next visible item for this worker. Returns null if none.
        /// </summary>
        public (long Id, string JsonPayload)? Dequeue(string topic, TimeSpan lease)
        {
            // Topic must be non-null because it is bound into the claim filter.
            if (topic == null)
                throw new ArgumentNullException(nameof(topic));

            EnsureCreated();

            using var conn = new SqliteConnection(_connectionString);
            conn.Open();
            // The claim and the read run in one transaction so the row read back is the one just
            // claimed.
            using var tx = conn.BeginTransaction(IsolationLevel.ReadCommitted);

            // One timestamp drives both the visibility check and the lease end; e.g. now 10:00:00
            // with a 30 s lease gives until 10:00:30.
            var now = DateTime.UtcNow;
            var until = now.Add(lease);
            var nowStr = now.ToString("o");
            var untilStr = until.ToString("o");

            // Claim one row if visible and unclaimed
            conn.Execute(@"
                        WITH cte AS (
                            SELECT Id FROM Queue
                            WHERE Topic = @t AND ClaimedBy IS NULL AND VisibleAfterUtc <= @now
                            ORDER BY Id
                            LIMIT 1
                        )
                        UPDATE Queue
                        SET ClaimedBy = @w,
                            ClaimedUntilUtc = @until,
                            Attempts = Attempts + 1
                        WHERE Id IN (SELECT Id FROM cte);", new { t = topic, now = nowStr, w = WorkerId, until = untilStr }, transaction: tx);

            // Fetch the claimed row
            var row = conn.QueryFirstOrDefault<(long Id, string Payload)>(@"
                        SELECT Id, Payload FROM Queue
                        WHERE ClaimedBy = @w AND ClaimedUntilUtc = @until
                        ORDER BY Id DESC
                        LIMIT 1;", new { w = WorkerId, until = untilStr }, transaction: tx);

            // Commits even when nothing was claimed; that transaction is simply empty.
            tx.Commit();
            // A default tuple has Id 0, which no real row has, so 0 means nothing was claimable.
            return row.Id != 0 ? row : null;

        }
        /// <summary>
        /// Determines whether a message with the specified topic and attribute filters exists in
        /// the underlying message store.
        /// </summary>
        /// <remarks>The attributeFilters parameter allows for filtering messages based on top-level payload
        /// attribute names. Attribute names must be valid identifiers and are expressed as keys sent
        /// into a json_extract query.</remarks>
        /// <param name="topic">The topic of the message to search for.</param>
        /// <param name="attributeFilters">A collection of key-value pairs representing attribute names and their expected values. Each key must be a valid
        /// alphanumeric identifier; values are compared literally unless they can be interpreted as booleans.</param>
        /// <returns>true if a message with the specified topic and matching attributes is found; otherwise, false.</returns>
        public bool IsMessageInQueue(string topic, IDictionary<string, string> attributeFilters)
        {
            // Null filters mean match on topic only.
            if (attributeFilters == null)
                attributeFilters = new Dictionary<string, string>();

            EnsureCreated();

            using (var conn = new SqliteConnection(_connectionString))
            {
                conn.Open();

                // Build dynamic WHERE clause
                var whereClauses = new List<string>();
                // Path and value are both bound as parameters; only the generated parameter names
                // enter the SQL text.
                var parameters = new DynamicParameters();

                // Base topic filter
                parameters.Add("topic", topic);

                // The index keeps parameter names unique: two filters give @path0/@val0 and
                // @path1/@val1.
                var index = 0;
                // All filters are ANDed; every one must match the same row.
                foreach (var filter in attributeFilters)
                {
                    // The name must be a plain identifier: letter or underscore, then letters,
                    // digits or underscores.
                    var attr = filter.Key;

                    // Ensure attribute name is a valid alfasnumeric(w/underscore) identifier to prevent SQL injection
                    if (!PayloadAttributeNameRegex.IsMatch(attr))
                    {
                        // Logged before throwing so bad callers show in logs even if the exception
                        // is swallowed.
                        _logger.LogError(
                          "[{name}] Invalid payload attribute name '{attr}' in IsMessageInQueue call.",
                          nameof(IsMessageInQueue),
                          attr);
                        // Throws on the first bad name, before any query runs.
                        throw new ArgumentException(
                            $"Invalid payload attribute name '{attr}'.",
                            nameof(attributeFilters));
                    }

                    // Positional names avoid colliding with the @topic parameter.
                    var pathParam = $"path{index}";
                    // Values go through parameters, never into the SQL text.
                    var valueParam = $"val{index}";

                    // JSON path of the form $.Attr
                    whereClauses.Add(
                        $"json_extract(Payload, @{pathParam}) = @{valueParam}");

                    // Pass the JSON path as a parameter
                    parameters.Add(pathParam, value: $"$.{attr}");

                    // Parse value as bool if possible, else keep as string
                    if (bool.TryParse(filter.Value, out bool boolVal))
                        parameters.Add(valueParam, boolVal);
                    else
                        parameters.Add(valueParam, filter.Value);

                    // Advances once per filter so names stay sequential.
                    index++;
                }

                // Combine base topic filter with attribute filters
                var whereAttributeClause = whereClauses.Count > 0
                    ? " AND " + string.Join(" AND ", whereClauses)
                    : string.Empty;

                // With no filters this becomes just "Topic = @topic".
                var whereClause = $"Topic = @topic{whereAttributeClause}";

                // Searches every queued row, claimed or not and visible or not.
                var sql = $@"
                    SELECT 1
                    FROM Queue
                    WHERE {whereClause}
                    LIMIT 1;";

                // SELECT 1 returns no row when nothing matches, so the nullable result
                // distinguishes found from not found.
                var count = conn.ExecuteScalar<int?>(sql, parameters);

                // Found means at least one row matched.
                return count.HasValue;
            }
        }
        /// <summary>
        /// Determines whether a message with the specified ID exists in the underlying message store.
        /// </summary>
        /// <param name="id">The unique identifier of the message to search for.</param>
        /// <returns>true if a message with the specified ID is found; otherwise, false.</returns>
        public bool IsMessageInQueue(long id)
        {
            // Schema check keeps a fresh database from failing on a missing table.
            EnsureCreated();
            using (var conn = new SqliteConnection(_connectionString))
            {
                conn.Open();
                // COUNT always returns a row, so the > 0 test decides the result.
                var count = conn.ExecuteScalar<int?>(@"
                    SELECT COUNT(1) FROM Queue
                    WHERE Id = @id;", new { id });
                return count.HasValue && count.Value > 0;
            }
        }

        /// <summary>
        /// Moves the row into history and deletes it in one transaction, so a message is never in
        /// both tables or in neither.
        /// </summary>
        public void Complete(long id)
        {
            EnsureCreated();
            using var conn = new SqliteConnection(_connectionString);
            conn.Open();

            // One transaction covers copy, delete and trim.
            using var tx = conn.BeginTransaction();

            // Copy message to history (single statement)
            var completedAt = DateTime.UtcNow.ToString("o");
            // Zero rows copied means the id is gone already, so a repeat Complete is a no-op.
            if (conn.Execute(
                @"INSERT INTO QueueHistory (Id, Topic, Payload, Attempts, CompletedBy, CompletedAtUtc, EnqueuedUtc)
                          SELECT Id, Topic, Payload, Attempts, @completedBy, @completedAt, EnqueuedUtc
                          FROM Queue
                          WHERE Id = @id;",
                new { id, completedBy = WorkerId, completedAt }, transaction: tx
            ) == 0)
            {
                // Nothing was written, so rollback only ends the transaction.
                tx.Rollback();
                return; // nothing to do
            }

            // Deleted only after the history copy succeeded.
            conn.Execute(@"DELETE FROM Queue WHERE Id = @id;", new { id }, transaction: tx);

            // Keep only the most recent 100 rows in QueueHistory
            conn.Execute(@"DELETE FROM QueueHistory
                          WHERE rowid NOT IN (
                              SELECT rowid FROM QueueHistory
                              ORDER BY rowid DESC
                              LIMIT 100
                          );", transaction: tx);

            // History never exceeds 100 rows after a commit; older completions are dropped by
            // rowid.
            tx.Commit();
        }

        /// <summary>
        /// Copies the row into the dead-letter table without removing it from Queue and without a
        /// transaction; callers must follow with a delete such as Complete.
        /// </summary>
        public void SendToDeadLetterQueue(long id, string lastError)
        {
            // Schema check keeps the copy from failing on a missing table.
            EnsureCreated();
            using var conn = new SqliteConnection(_connectionString);
            conn.Open();

            // LastAttemptAtUtc and DeadLetteredAtUtc share one timestamp.
            var deadLetteredAt = DateTime.UtcNow.ToString("o");

            // Inserts nothing if the id is already gone.
            conn.Execute(@"INSERT INTO QueueDeadLetter (Id, Topic, Payload, Attempts, DeadLetteredAtUtc, LastAttemptBy, LastAttemptAtUtc, LastError)
                    SELECT Id, Topic, Payload, Attempts, @deadLetteredAt, @lastAttemptBy, @lastAttemptAt, @lastError
                    FROM Queue
                    WHERE Id = @id;",
                    new
                    {
                        id,
                        deadLetteredAt,
                        lastAttemptBy = WorkerId,
                        lastAttemptAt = deadLetteredAt,
                        lastError
                    });
        }

        /// <summary>
        /// Releases the claim and hides the message for delay; after too many attempts it goes to
        /// the dead-letter store instead.
        /// </summary>
        public void Abandon(long id, TimeSpan delay, string lastError = null)
        {
            // Schema check keeps the attempt lookup from failing on a missing table.
            EnsureCreated();
            using var conn = new SqliteConnection(_connectionString);
            // The attempt read and the later update are separate statements with no transaction.
            conn.Open();
            // Fetch attempts for this message
            var attempts = conn.ExecuteScalar<int?>(
                "SELECT Attempts FROM Queue WHERE Id = @id;", new { id });

            // No row means nothing to release.
            if (!attempts.HasValue)
                return; // message might have been completed concurrently

            // If the message has failed too many times, move it to the dead-letter queue
            if (attempts > ATTEMPT_DLQ_THRESHOLD)
            {
                // Attempts counts claims, so with a threshold of 3 the fourth failed claim
                // dead-letters; Complete then deletes it from Queue and also records it in
                // history.
                SendToDeadLetterQueue(id, lastError);
                Complete(id);
                return;
            }

            // A zero delay makes the message visible at once.
            var vis = DateTime.UtcNow.Add(delay).ToString("o");

            // Attempts are kept, so the next Dequeue continues the count.
            conn.Execute(@"UPDATE Queue
                    SET ClaimedBy = NULL,
                        ClaimedUntilUtc = NULL,
                        VisibleAfterUtc = @vis
                    WHERE Id = @id;",
                        new { vis, id });
        }

        /// <summary>
        /// Optional janitor: remove claims that expired without Complete/Abandon (e.g., crash).
        /// </summary>
        public int RenewVisibilityOfExpiredLeases()
        {
            // Schema check keeps the update from failing on a missing table.
            EnsureCreated();
            using var conn = new SqliteConnection(_connectionString);
            conn.Open();

            // Leases whose end is at or before now are cleared and the rows become visible
            // immediately; Attempts are not reset.
            var nowStr = DateTime.UtcNow.ToString("o");
            return conn.Execute(@"UPDATE Queue
                        SET ClaimedBy = NULL,
                            ClaimedUntilUtc = NULL,
                            VisibleAfterUtc = @now
                        WHERE ClaimedBy IS NOT NULL AND ClaimedUntilUtc <= @now;",
                        new { now = nowStr });
        }
    }
}
