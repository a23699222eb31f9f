/*
 * Builds Entity Framework contexts for the main, audit-log and application databases and makes
 * sure each database is migrated before a context is returned. Every factory method first probes
 * the connection with a throwaway context, and a failed probe clears the migrator's cache entry
 * and forces migration. QWDbMigrator remembers each normalized connection string it has handled,
 * so later calls return at once until that entry is cleared. It serializes migration with a
 * per-key in-process lock plus a lock file. Writable main and application contexts get a
 * save-changes interceptor.
 */
using Microsoft.EntityFrameworkCore;
using PELTENOR.Core.Configuration.Options;
using PELTENOR.Core.Features.Documents.Events;
using PELTENOR.Core.Features.Users.Events;
using PELTENOR.Data;
using QW.Logging;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace PELTENOR.Core.Data
{
    public static class QWDbContextFactory
    {
        private static readonly QWLogger _logger = new(typeof(QWDbContextFactory));

        // The named options the callers pass (useSharedCache, enablePooling, enableSqlLogging, enableRecreateDatabase,
        // validateDatabase) change nothing here: every call probes its database and migrates (creates) it when the probe fails.
        public static QWDbContext Create(SharedConfigConnectionsOptions connectionOptions, bool readOnly = false, bool migrate = true, bool useSharedCache = true, bool enablePooling = false)
        {
            if (string.IsNullOrWhiteSpace(connectionOptions.QWDb))
            {
                _logger.LogError("Connection string is null or empty.");
                throw new ArgumentException("Connection string is null or empty.", nameof(connectionOptions.QWDb));
            }

            using(var context = new QWDbContext(connectionOptions.QWDb, connectionOptions.DbType, false))
            {
                if (!context.TryConnection())
                {
                    // Clearing the entry matters because Migrate returns at once for keys it has
                    // already handled. Without it, a database that fails the probe would not be
                    // migrated again in this process. A migrate value of false from the caller is
                    // overridden here.
                    QWDbMigrator.ClearConnectionStringFromCache(connectionOptions.QWDb);
                    migrate = true;
                }
            }

            if (migrate)
            {
                var migrator = new QWDbMigrator(connectionOptions.QWDb, connectionOptions.DbType, () => new QWDbContext(connectionOptions.QWDb, connectionOptions.DbType, false));
                migrator.Migrate();
            }

            var dbContext = new QWDbContext(connectionOptions.QWDb, connectionOptions.DbType, readOnly);

            // Read-only contexts get no interceptor.
            if (!readOnly)
                dbContext.UseOnSaveChangesInterceptor(new UserOnSaveChangesInterceptor());

            return dbContext;
        }

        public static QWAuditLogsDbContext CreateAuditLog(SharedConfigConnectionsOptions connectionOptions, string applicationFilePath, bool readOnly = false, bool migrate = true, bool enableRecreateDatabase = false, bool validateDatabase = false)
        {
            // Resolution example: with a non-blank applicationFilePath and AuditDbType MsAccess,
            // the per-application string from BuildApplicationLogsLocalConnectionString is used.
            // With any other AuditDbType, or a blank path, AuditLogsDb is used instead. A blank
            // path passes through unchanged and counts as blank in the next test.
            var combinedConnectionFile = string.IsNullOrWhiteSpace(applicationFilePath) ? applicationFilePath : QWAuditLogsDbContext.BuildApplicationLogsLocalConnectionString(applicationFilePath);
            var resolvedLogConnectionString = string.IsNullOrWhiteSpace(combinedConnectionFile) || connectionOptions.AuditDbType != QWDbType.MsAccess ?
                connectionOptions.AuditLogsDb :
                combinedConnectionFile;

            if (string.IsNullOrWhiteSpace(resolvedLogConnectionString))
            {
                _logger.LogError("Connection string is null or empty.");
                throw new ArgumentException("Connection string is null or empty.", nameof(resolvedLogConnectionString));
            }

            using (var context = new QWAuditLogsDbContext(resolvedLogConnectionString, connectionOptions.AuditDbType, false))
            {
                if (!context.TryConnection()){
                    QWDbMigrator.ClearConnectionStringFromCache(resolvedLogConnectionString);
                    migrate = true;
                }
            }

            if (migrate)
            {
                var migrator = new QWDbMigrator(resolvedLogConnectionString!, connectionOptions.AuditDbType, () => new QWAuditLogsDbContext(resolvedLogConnectionString!, connectionOptions.AuditDbType, false));
                migrator.Migrate();
            }

            // Audit contexts get no save-changes interceptor, whether read-only or not.
            return new QWAuditLogsDbContext(resolvedLogConnectionString!, connectionOptions.AuditDbType, readOnly);
        }

        public static QWAuditLogsDbContext CreateAuditLog(SharedConfigConnectionsOptions connectionOptions, bool readOnly = false, bool migrate = true, bool useSharedCache = true, bool enableSqlLogging = false)
        {
            // Passing a null path means the connection always resolves to AuditLogsDb.
            return CreateAuditLog(connectionOptions, null, readOnly, migrate);
        }

        public static QWApplicationDbContext CreateApplication(string connectionString, bool readOnly = false, bool migrate = true, bool asReadOnly = false, bool trackChanges = true,
            bool useSharedCache = true, bool enableRecreateDatabase = false, bool validateDatabase = false)
        {
            // Application databases are always opened as MsAccess, whatever the shared
            // configuration says.
            var dbType = QWDbType.MsAccess;
            // Either flag makes the context read-only; for example, readOnly false with asReadOnly
            // true yields a read-only context with no interceptor.
            readOnly |= asReadOnly;

            if (string.IsNullOrWhiteSpace(connectionString))
            {
                _logger.LogError("Connection string is null or empty.");
                throw new ArgumentException("Connection string is null or empty.", nameof(connectionString));
            }

            using (var context = new QWApplicationDbContext(connectionString, dbType, false))
            {
                if (!context.TryConnection())
                {
                    QWDbMigrator.ClearConnectionStringFromCache(connectionString);
                    migrate = true;
                }
            }

            if (migrate)
            {
                var migrator = new QWDbMigrator(connectionString, dbType, () => new QWApplicationDbContext(connectionString, dbType, false));
                migrator.Migrate();
            }

            var applicationContext = new QWApplicationDbContext(connectionString ?? string.Empty, dbType, readOnly);
            // With trackChanges false, queries return untracked entities, so SaveChanges does not
            // see edits to them unless they are attached.
            if (!trackChanges) applicationContext.ChangeTracker.QueryTrackingBehavior = QueryTrackingBehavior.NoTracking;

            if (!readOnly)
                applicationContext.UseOnSaveChangesInterceptor(new DocumentOnSaveChangesInterceptor());

            return applicationContext;
        }

        public static IQWDbContextInitializer GetInitializer(QWDbType databaseType)
        {
            return QWBaseDBContext.GetInitializer(databaseType);
        }
    }

    /// <summary>
    /// Applies EF Core migrations for one connection string. Static dictionaries shared by all
    /// instances record which databases have already been handled.
    /// </summary>
    public sealed class QWDbMigrator
    {
        private readonly Func<QWBaseDBContext> _contextFactory;
        private readonly string _connectionString;
        private readonly QWDbType _dbType;

        public QWDbMigrator(string connectionString, QWDbType dbType, Func<QWBaseDBContext> contextFactory)
        {
            if (string.IsNullOrWhiteSpace(connectionString))
                throw new ArgumentException("Connection string cannot be null or whitespace.", nameof(connectionString));

            _connectionString = connectionString;
            _dbType = dbType;
            _contextFactory = contextFactory ?? throw new ArgumentNullException(nameof(contextFactory));
        }

        /// <summary>
        /// Removing both entries makes the next Migrate for this connection string run the full
        /// check again. Blank strings are ignored.
        /// </summary>
        public static void ClearConnectionStringFromCache(string connectionString)
        {
            if (string.IsNullOrWhiteSpace(connectionString))
                return;

            var key = GetDatabaseKey(connectionString);
            _initializedDatabaseKeys.TryRemove(key, out _);
            _migrationGates.TryRemove(key, out _);
        }

        private static readonly QWLogger _logger = new(typeof(QWDbMigrator));
        /// <summary>
        /// Holds one lock object per database key, so migrations of different databases do not
        /// block each other.
        /// </summary>
        private static readonly System.Collections.Concurrent.ConcurrentDictionary<string, object> _migrationGates = new(StringComparer.Ordinal);
        /// <summary>
        /// Used as a set, and the byte value is ignored. A key is added only after
        /// DoDatabaseMigrations returns without throwing.
        /// </summary>
        private static readonly System.Collections.Concurrent.ConcurrentDictionary<string, byte> _initializedDatabaseKeys = new(StringComparer.Ordinal);
        /// <summary>
        /// Double-checked locking: the first lookup avoids the lock on the common path. The second,
        /// inside the lock, stops a thread that waited on the gate from migrating again after
        /// another thread finished. If DoDatabaseMigrations throws, the key stays unmarked and the
        /// next call retries.
        /// </summary>
        public void Migrate()
        {
            var databaseKey = GetDatabaseKey(_connectionString);

            if (_initializedDatabaseKeys.ContainsKey(databaseKey))
                return;

            var migrationGate = _migrationGates.GetOrAdd(databaseKey, static _ => new object());

            lock (migrationGate)
            {
                if (_initializedDatabaseKeys.ContainsKey(databaseKey))
                    return;

                DoDatabaseMigrations();

                _initializedDatabaseKeys.TryAdd(databaseKey, 0);
            }
        }

        /// <summary>
        /// Opens its own context and reports whether any migration is pending. It neither reads nor
        /// updates the cache.
        /// </summary>
        public bool HasPendingMigrations()
        {
            using (var context = _contextFactory())
            {
                return context.Database.GetPendingMigrations().Any();
            }
        }

        private void DoDatabaseMigrations()
        {
            try
            {
                using (var context = _contextFactory())
                {
                    // This cheap check runs outside the file lock. When nothing is pending, the
                    // lock file is never touched and OnDatabaseMigrated does not run.
                    if (!context.Database.GetPendingMigrations().Any())
                    {
                        _logger.LogDebug("[{name}], No migrations pending", nameof(DoDatabaseMigrations));
                        return;
                    }
                }

                var initializer = QWDbContextFactory.GetInitializer(_dbType);
                var migrated = false;

                // The lock from DbExclusiveFileLock.Acquire on the initializer's lock-file path is
                // held while pending migrations are re-read and applied. It is released when this
                // using block ends.
                using (var context = _contextFactory())
                using (DbExclusiveFileLock.Acquire(initializer.GetDatabaseLockFilePath(context, null), TimeSpan.FromMinutes(5), TimeSpan.FromSeconds(1)))
                {
                    // Re-read under the lock because another lock holder may have applied the
                    // migrations since the first check. In that case the count is zero and nothing
                    // runs.
                    var pendingMigrations = context.Database.GetPendingMigrations().ToList();

                    if (pendingMigrations.Count > 0)
                    {
                        _logger.LogDebug("[{name}], Applying {count} pending migrations: {migrations}",
                            nameof(DoDatabaseMigrations), pendingMigrations.Count, string.Join(", ", pendingMigrations));

                        context.Database.Migrate();
                        context.Database.CloseConnection();

                        migrated = true;
                    }
                }

                // OnDatabaseMigrated runs with a fresh context after the lock is released, and
                // only when this call applied migrations.
                if (migrated)
                {
                    using (var context = _contextFactory())
                    {
                        initializer.OnDatabaseMigrated(context);
                    }
                }
            }
            catch (Exception ex)
            {
                // Logs a masked connection string and rethrows, so Migrate leaves the key
                // unmarked.
                _logger.LogError(ex, "[{name}], Error running database migrations. Connection: '{connectionString}'", nameof(DoDatabaseMigrations), MaskConnectionString(_connectionString));
                throw;
            }
        }

        /// <summary>
        /// Key lookup in DbConnectionStringBuilder is case-insensitive, so "password" or "PWD" is
        /// masked too. If the string cannot be parsed, an empty string is returned and the raw text
        /// never reaches the log.
        /// </summary>
        private static string MaskConnectionString(string connectionString)
        {
            try
            {
                var builder = new System.Data.Common.DbConnectionStringBuilder { ConnectionString = connectionString };
                foreach (var key in new[] { "Password", "Pwd" })
                {
                    if (builder.ContainsKey(key))
                        builder[key] = "*****";
                }

                return builder.ConnectionString;
            }
            catch
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Builds a canonical form: keys sorted case-insensitively and uppercased, string values
        /// trimmed, and pairs joined with ';'. Example: "Data Source=a.db;Mode=RW" and "mode=RW;
        /// data source=a.db" both become "DATA SOURCE=a.db;MODE=RW" and hash alike. "a.db" and
        /// "A.DB" differ because values keep their case.
        /// </summary>
        private static string GetDatabaseKey(string connectionString)
        {
            var normalized = (connectionString ?? string.Empty).Trim();

            try
            {
                var builder = new System.Data.Common.DbConnectionStringBuilder { ConnectionString = normalized };
                var keys = new List<string>();
                foreach (string key in builder.Keys)
                    keys.Add(key);

                keys.Sort(StringComparer.OrdinalIgnoreCase);

                var sb = new System.Text.StringBuilder(normalized.Length + 64);
                for (int i = 0; i < keys.Count; i++)
                {
                    var key = keys[i];
                    var raw = builder[key];
                    var value = raw is string s ? s.Trim() : raw?.ToString() ?? string.Empty;

                    sb.Append(key.Trim().ToUpperInvariant());
                    sb.Append('=');
                    sb.Append(value);
                    if (i < keys.Count - 1)
                        sb.Append(';');
                }

                normalized = sb.ToString();
            }
            catch
            {
                //If we can't parse it, just use the original connection string as the key. Better to have a duplicate key for equivalent-but-differently-formatted connection strings than to fail to migrate at all.
            }

            // Returns the lowercase hex SHA-256 digest, 64 characters long, so the dictionaries
            // hold digests rather than connection text.
            using (var sha256 = System.Security.Cryptography.SHA256.Create())
            {
                var bytes = System.Text.Encoding.UTF8.GetBytes(normalized);
                var hash = sha256.ComputeHash(bytes);
                var builder = new System.Text.StringBuilder(hash.Length * 2);

                for (int i = 0; i < hash.Length; i++)
                {
                    builder.Append(hash[i].ToString("x2"));
                }

                return builder.ToString();
            }
        }
    }
}
