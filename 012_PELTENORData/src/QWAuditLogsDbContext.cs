/*
 * Entity Framework context over audit logs and a settings table, built on the shared base context.
 * Model building lets the active initializer adjust text-column case handling and marks three
 * audit ID columns as generated on add. Static helpers derive a log database file path that sits
 * beside an application file. The write check inserts a throwaway setting inside a transaction and
 * rolls it back whether the write succeeds or fails.
 */
using Microsoft.EntityFrameworkCore;
using PELTENOR.Data;
using PELTENOR.Data.AuditLogModels;
using PELTENOR.Logging;
using PELTENOR.Shared;
using System.ComponentModel;
using System.IO;

namespace PELTENOR.Data
{
    public class QWAuditLogsDbContext : QWBaseDBContext
    {
        private static readonly QWLogger _logger = new(typeof(QWAuditLogsDbContext));

        public QWAuditLogsDbContext()
        {
        }

        public QWAuditLogsDbContext(string connectionString, QWDbType dbType, bool readOnly) : base(connectionString, dbType, readOnly)
        {
        }

        public DbSet<Setting> Settings { get => Set<Setting>(); }

        public DbSet<UserAuditLog> UserAuditLogs { get => Set<UserAuditLog>(); }

        public DbSet<AuthenticationAuditLog> AuthenticationAuditLogs { get => Set<AuthenticationAuditLog>(); }

        public DbSet<DocumentAuditLog> DocumentAuditLogs { get => Set<DocumentAuditLog>(); }

        public DbSet<DocumentRunAuditLog> DocumentRunAuditLogs { get => Set<DocumentRunAuditLog>(); }

        /// <summary>
        /// Reports false for the base context's local caching option.
        /// </summary>
        public override bool AllowLocalCaching => false;



        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            // The initializer returned by the base context decides case handling for each entity's
            // text columns.
            IQWDbContextInitializer init = GetInitializer();
            init.SetIgnoreCaseOnTextProperties(modelBuilder.Entity<UserAuditLog>());
            init.SetIgnoreCaseOnTextProperties(modelBuilder.Entity<AuthenticationAuditLog>());
            init.SetIgnoreCaseOnTextProperties(modelBuilder.Entity<DocumentRunAuditLog>());

            // The store fills in the Id values of these three entities when rows are added.
            modelBuilder.Entity<UserAuditLog>().Property(u => u.Id).ValueGeneratedOnAdd();
            modelBuilder.Entity<AuthenticationAuditLog>().Property(u => u.Id).ValueGeneratedOnAdd();
            modelBuilder.Entity<DocumentRunAuditLog>().Property(u => u.Id).ValueGeneratedOnAdd();
        }

        public static string BuildApplicationLogsLocalConnectionString(string applicationFilePath = null)
        {
            // The file path is wrapped in quotes so paths with spaces stay one value; a blank path
            // is simply quoted as given.
            return "Data Source=\"" + GetLogsLocalDatabaseFilePath(applicationFilePath) + "\"";
        }

        public static string GetLogsLocalDatabaseFilePath(string applicationFilePath)
        {
            // Null, empty or whitespace input is returned unchanged, and no path work is done.
            if (string.IsNullOrWhiteSpace(applicationFilePath)) return applicationFilePath;
            // A trailing 6 in the extension is carried over: data.db6 becomes data.LOGS.QWSDB6,
            // while data.db becomes data.LOGS.QWSDB.
            var add = Path.GetExtension(applicationFilePath).EndsWith("6") ? "6" : "";
            // When the directory helper returns null, the root of the path is used as the folder
            // instead.
            return Path.Combine(PathUtils.GetDirectoryNameSafe(applicationFilePath) ?? Path.GetPathRoot(applicationFilePath),
                Path.ChangeExtension(Path.GetFileName(applicationFilePath), ".LOGS.QWSDB" + add));
        }

        protected override bool TestCanCreateWriteConnection()
        {
            // Read-only contexts report no write access without touching the database.
            if (ReadOnly) return false;
            _logger.LogDebug("[{name}] Checking connection, attempting to write to db.", nameof(TestCanCreateWriteConnection));
            // The transaction keeps the probe row from persisting; the using declaration disposes
            // it after the rollback.
            using var transaction = Database.BeginTransaction();
            try
            {
                // A fresh time-ordered UUID keeps the test key distinct from real settings and
                // from concurrent checks.
                var testName = "Test." + Uuid.NewUuidV7().ToString();
                Settings.Add(new Setting()
                {
                    Name = testName,
                    Value = "true"
                });
                SaveChanges();
                // The setting is looked up by its name as the key; a non-null result counts as a
                // working write connection.
                var ownUser = Settings.Find(testName);
                // The rollback comes before the return so the probe row is discarded.
                transaction.Rollback();
                return ownUser != null;
            }
            catch (System.Exception e)
            {
                // Any failure, including one thrown by SaveChanges, is rolled back, logged and
                // reported as no write access.
                transaction.Rollback();
                _logger.LogError(e, "[{name}] Checking connection, failed to write to db.", nameof(TestCanCreateWriteConnection));
                return false;
            }
        }
    }
}
