using Microsoft.Data.Sqlite;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Metadata.Builders;
using Microsoft.EntityFrameworkCore.Sqlite.Infrastructure.Internal;
using Microsoft.EntityFrameworkCore.Storage;
using PELTENOR.Logging;
using PELTENOR.Shared;
using System;
using System.IO;
using System.Linq;


namespace PELTENOR.Data
{
    /// <summary>
    /// Implements specific SQLite database functionality.
    /// </summary>
    public class SqliteQWDbContextInitializer
        : IQWDbContextInitializer
    {
        private const int MAX_CONNECTION_RETRIES = 8;
        private const int SQLITE_ERROR_BUSY = 5;
        private const int SQLITE_ERROR_LOCKED = 6;

        private static readonly QWLogger _logger = new QWLogger(typeof(SqliteQWDbContextInitializer));
        private static readonly QWLogger _timingLogger = new QWLogger(typeof(SqliteQWDbContextInitializer), true);
        #region ConfigureConnection

        /// <summary>
        /// Configures SQLite specific properties and attempts to make the database a bit more robust
        /// and easier to access from multiple applications.
        /// </summary>
        /// <param name="context"></param>
        /// <param name="optionsBuilder"></param>
        public void ConfigureConnection(IQWDbContext context, DbContextOptionsBuilder optionsBuilder)
        {
            var builder = GetConnectionStringBuilder(context);

            // A missing file is only logged here; the connection is still configured so later
            // checks decide how to handle it.
            if (builder == null || !File.Exists(builder.DataSource))
            {
                _logger.LogDebug("[{name}] File not found configuring Sqlite connection : {ConnectionString}", nameof(ConfigureConnection), context.ConnectionString ?? "[null]");
            }

            // Read-only mode is written back into the connection string so SQLite itself refuses
            // writes, not just this code.
            if (builder != null && context.ReadOnly)
            {
                builder.Mode = SqliteOpenMode.ReadOnly;
                context.ConnectionString = builder.ToString();
            }

            optionsBuilder
                .UseSqlite(context.ConnectionString,
                    x => x.MigrationsAssembly("PELTENOR.Data.Migration.Sqlite"))
                .AddInterceptors(new SqliteBusyTimeoutInterceptor());
            // Initialises the native SQLite provider bundle before the first connection is opened.
            SQLitePCL.Batteries.Init();
        }

        /// <summary>
        /// Returns null instead of throwing when the connection string cannot be parsed.
        /// </summary>
        private SqliteConnectionStringBuilder? GetConnectionStringBuilder(IQWDbContext context)
        {
            try
            {
                return new SqliteConnectionStringBuilder(context.ConnectionString);
            }
            catch (Exception)
            {
            }
            return null;
        }
        #endregion ConfigureConnection

        #region EnsureCanCreateReadWriteConnections
        /// <summary>
        /// SQLite is a bit tricky. The read/write connection will attempt to create
        /// some files in the database directory. It will fail if the directory is readonly
        /// or the user doesn't have sufficient rights.
        /// </summary>
        /// <param name="context"></param>
        /// <returns></returns>
        public bool EnsureCanCreateReadWriteConnections(IQWDbContext context)
        {
            // Read-only contexts are never reported as able to write.
            if (context.ReadOnly) return false;
            var builder = new SqliteConnectionStringBuilder(context.ConnectionString);

            // In-memory databases have no file or directory, so the file checks below do not
            // apply.
            if (builder.DataSource.Contains(":memory:"))
            {
                return true;
            }

            if (!File.Exists(builder.DataSource))
            {
                _logger.LogDebug("[{name}] File does not exist. Path: {path}", nameof(EnsureCanCreateReadWriteConnections), builder.DataSource);
                return false;
            }

            try
            {
                // Clears the read-only attribute so SQLite can open the file for writing.
                if (File.GetAttributes(builder.DataSource).HasFlag(FileAttributes.ReadOnly))
                {
                    _logger.LogDebug("[{name}] File '{file}' is readonly. Attempting to make it not readonly.", nameof(EnsureCanCreateReadWriteConnections), builder.DataSource);
                    File.SetAttributes(builder.DataSource, File.GetAttributes(builder.DataSource) & ~FileAttributes.ReadOnly);
                }

                // SQLite needs to create and delete journal files next to the database, so the
                // same directory is probed with a throwaway file. If no directory name can be
                // derived, the path root is used.
                var fileName = Path.Combine(PathUtils.GetDirectoryNameSafe(builder.DataSource) ?? Path.GetPathRoot(builder.DataSource), Path.GetRandomFileName());
                // DeleteOnClose makes the file vanish when the stream closes; if it still exists
                // afterwards, files in that folder cannot be deleted.
                using (var tempStream = File.Create(fileName, 1, FileOptions.DeleteOnClose))
                {
                }
                if (File.Exists(fileName))
                {
                    _logger.LogDebug("[{name}] Unable to delete file in folder '{path}'. SQLite will have issues.", nameof(EnsureCanCreateReadWriteConnections), builder.DataSource);
                    return false;
                }

                return true;
            }
            catch (Exception ex)
            {
                // Any IO or permission error counts as not writable.
                _logger.LogError(ex, "Error checking readonly connection.");
            }

            return false;
        }
        #endregion EnsureCanCreateReadWriteConnections

        #region DatabaseExists
        /// <summary>
        /// Checks to see if the database exists.
        /// </summary>
        /// <param name="context"></param>
        /// <returns></returns>
        public bool DatabaseExists(IQWDbContext context)
        {
            var builder = new SqliteConnectionStringBuilder(context.ConnectionString);

            if (builder.DataSource.Contains(":memory:"))
            {
                return true;
            }

            return File.Exists(builder.DataSource);
        }
        #endregion DatabaseExists

        #region OnDatabaseMigrated

        /// <inheritdoc />
        public void OnDatabaseMigrated(QWBaseDBContext context)
        {
            // Switches the database out of WAL mode after migration, then truncates any leftover
            // WAL file so only the main database file remains.
            context.Database.ExecuteSqlRaw("PRAGMA journal_mode = DELETE");
            context.Database.ExecuteSqlRaw("PRAGMA wal_checkpoint(TRUNCATE)");

        }
        #endregion OnDatabaseMigrated

        #region SetIgnoreCase
        /// <summary>
        /// SQLite doesn't have the concept of case sensitivity. So I am using a collation to do this. It handles
        /// collating so much for case insensitive ordering, but doesn't allow an index or foreign key reference on that
        /// column. So sorting is faster if the column is specifically properly cased. This isn't possible if the table is
        /// handling keeping track of duplicate records. 
        /// 
        /// My assumption is that queries will be faster when avoiding this collation.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="builder"></param>
        public void SetIgnoreCaseOnTextProperties<T>(EntityTypeBuilder<T> builder)
            where T : class
        {
            // Only string properties get the NOCASE column type; other types keep their default
            // mapping.
            var textProperties = builder.Metadata.GetProperties()
                .Where(p => p.ClrType == typeof(string)).ToList();

            foreach (var prop in textProperties)
                prop.SetColumnType("TEXT COLLATE NOCASE");
        }
        #endregion SetIgnoreCase

        #region GetDatabaseLockFilePath
        /// <summary>
        /// Given a SqliteConnectionStringBuilder, this determines what the lock file
        /// path is for it. 
        /// </summary>
        /// <param name="builder"></param>
        /// <param name="suffix">Addition to the database extension. (Defaults : 'lock')</param>
        /// <returns></returns>
        public static string? GetDatabaseLockFilePath(SqliteConnectionStringBuilder? builder, string? suffix = null)
        {
            if (builder == null) return null;
            // A null or empty suffix falls back to "lock".
            if (string.IsNullOrEmpty(suffix)) suffix = "lock";
            var extension = Path.GetExtension(builder.DataSource);
            // The suffix is appended after the existing extension, so "data.db" becomes
            // "data.db.lock"; a file with no extension gets ".lock".
            return Path.ChangeExtension(builder.DataSource, $"{extension}.{suffix}");
        }

        /// <summary>
        /// This creates the filepath for database lock files. Since SQLite doesn't support
        /// multiple writers concurrently, these files are used to allow a session to determine
        /// if this should be allowed.
        /// 
        /// If the file extension is `.db` the file will become this: `.db.lock`
        /// </summary>
        /// <param name="context"></param>
        /// <param name="suffix"></param>
        /// <returns></returns>
        public string? GetDatabaseLockFilePath(IQWDbContext context, string? suffix = null)
        {
            return GetDatabaseLockFilePath(GetConnectionStringBuilder(context), suffix);
        }
        #endregion GetDatabaseLockFilePath

        #region ShouldEnforceSingleWriter
        /// <summary>
        /// SQLite doesn't directly support multi-writer, however it does allow for multi-reader.
        /// This checks that the database is setup to allow PELTENOR to enforce the single writer
        /// limitation.
        /// </summary>
        /// <param name="context"></param>
        /// <returns></returns>
        public bool ShouldEnforceSingleWriter(IQWDbContext context)
        {
            // This builder can be null when the connection string does not parse, and the property
            // access below assumes it is not.
            var builder = GetConnectionStringBuilder(context);
            
            // In-memory databases are private to the connection, so there is no shared file to
            // guard.
            if (builder.DataSource.Contains(":memory:"))
            {
                return false;
            }

            // Without an existing file there is nothing to lock, so single-writer enforcement is
            // skipped.
            if (!File.Exists(builder.DataSource))
            {
                _logger.LogWarning("[{name}] File does not exist. Path: {path}", nameof(ShouldEnforceSingleWriter), builder.DataSource);
                return false;
            }

            return true;
        }
        #endregion ShouldEnforceSingleWriter
    }
}
