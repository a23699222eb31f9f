/*
 * Entity Framework Core context for one application's database, which lives in a file whose name
 * is derived from the application file. The static helpers turn an application path into that
 * database path and connection string, and GetApplicationFromConnectionString reads the file path
 * back from the instance's connection string. OnModelCreating has the initializer returned by
 * GetInitializer configure the text columns, declares lookup and unique indexes on variables,
 * alarms, triggers, actions and limits, and sets the delete rule for document history.
 */
using Microsoft.Data.Sqlite;
using Microsoft.EntityFrameworkCore;
using PELTENOR.Data.ApplicationModels;
using System.IO;

namespace PELTENOR.Data
{
    /// <summary>
    /// Database context of one application: its variables, alarms, documents and settings, in
    /// the file beside the application (&lt;app&gt;.QWSDB or &lt;app&gt;.QWSDB6).
    /// </summary>
    public class QWApplicationDbContext : QWBaseDBContext
    {
        public QWApplicationDbContext()
        {
        }

        /// <summary>
        /// Passes the connection string, database type and read-only flag straight to the base
        /// context.
        /// </summary>
        public QWApplicationDbContext(string connectionString, QWDbType dbType, bool readOnly) : base(connectionString, dbType, readOnly)
        {
        }

        /// <summary>
        /// Each property calls Set&lt;T&gt;() on every access instead of returning a stored DbSet
        /// field.
        /// </summary>
        public DbSet<ApplicationVariable> ApplicationVariables { get => Set<ApplicationVariable>(); }

        public DbSet<Alarm> Alarms { get => Set<Alarm>(); }

        public DbSet<AlarmTrigger> AlarmTriggers { get => Set<AlarmTrigger>(); }

        public DbSet<AlarmTriggerAction> AlarmTriggerActions { get => Set<AlarmTriggerAction>(); }

        public DbSet<AlarmTriggerLimit> AlarmTriggerLimits { get => Set<AlarmTriggerLimit>(); }

        public DbSet<Document> Documents { get => Set<Document>(); }

        public DbSet<DocumentDefinitionDetail> DocumentDefinitionDetails { get => Set<DocumentDefinitionDetail>(); }

        public DbSet<DocumentTemplateDetail> DocumentTemplateDetails { get => Set<DocumentTemplateDetail>(); }

        public DbSet<DocumentHistory> DocumentHistories { get => Set<DocumentHistory>(); }

        public DbSet<DocumentRunHistory> DocumentRunHistories { get => Set<DocumentRunHistory>(); }

        public DbSet<Setting> Settings { get => Set<Setting>(); }

        public static string BuildConnectionString(string applicationFilePath)
        {
            // The path is wrapped in double quotes so that spaces or semicolons in it do not break
            // the connection string.
            return "Data Source=\"" + GetDatabaseFilePath(applicationFilePath) + "\"";
        }

        /// <summary>
        /// "Plant.QWT6" gives "Plant.QWSDB6" and "Plant.QWT" gives "Plant.QWSDB".
        /// </summary>
        public static string GetDatabaseFilePath(string applicationFilePath)
        {
            // Only the extension's last character matters; a path with no extension gives an empty
            // string, so ".QWSDB" is added with no 6.
            var add = Path.GetExtension(applicationFilePath).EndsWith("6") ? "6" : "";
            return Path.ChangeExtension(applicationFilePath, ".QWSDB" + add);
        }

        /// <summary>
        /// The database file this context opens.
        /// </summary>
        public string GetApplicationFromConnectionString()
        {
            // The builder parses the instance's connection string, so a path quoted by
            // BuildConnectionString comes back without its quotes.
            return new SqliteConnectionStringBuilder(ConnectionString).DataSource;
        }

        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            // Settings keep plain TEXT; every other table's text columns ignore case.
            IQWDbContextInitializer init = GetInitializer();
            init.SetIgnoreCaseOnTextProperties(modelBuilder.Entity<ApplicationVariable>());
            init.SetIgnoreCaseOnTextProperties(modelBuilder.Entity<Alarm>());
            init.SetIgnoreCaseOnTextProperties(modelBuilder.Entity<AlarmTrigger>());
            init.SetIgnoreCaseOnTextProperties(modelBuilder.Entity<AlarmTriggerAction>());
            init.SetIgnoreCaseOnTextProperties(modelBuilder.Entity<AlarmTriggerLimit>());
            init.SetIgnoreCaseOnTextProperties(modelBuilder.Entity<Document>());
            init.SetIgnoreCaseOnTextProperties(modelBuilder.Entity<DocumentDefinitionDetail>());
            init.SetIgnoreCaseOnTextProperties(modelBuilder.Entity<DocumentTemplateDetail>());
            init.SetIgnoreCaseOnTextProperties(modelBuilder.Entity<DocumentHistory>());
            init.SetIgnoreCaseOnTextProperties(modelBuilder.Entity<DocumentRunHistory>());

            // Variable numbers are unique within one application database.
            modelBuilder.Entity<ApplicationVariable>().HasIndex(v => v.VariableNo).IsUnique();

            modelBuilder.Entity<Alarm>().HasIndex(a => a.CreatedAtUtc);
            modelBuilder.Entity<Alarm>().HasIndex(a => new { a.TargetViewName, a.CreatedAtUtc });
            // At most one alarm per variable, rule and calculation run.
            modelBuilder.Entity<Alarm>().HasIndex(a => new { a.ApplicationVariableId, a.RuleName, a.CalculationRunId }).IsUnique();

            modelBuilder.Entity<AlarmTrigger>().HasIndex(t => t.LogsheetRecordKey);
            // At most one trigger per alarm and view name.
            modelBuilder.Entity<AlarmTrigger>().HasIndex(t => new { t.AlarmId, t.ViewName }).IsUnique();
            modelBuilder.Entity<AlarmTrigger>().HasIndex(t => new { t.ViewName, t.LogsheetRecordKey });
            modelBuilder.Entity<AlarmTrigger>().HasIndex(t => new { t.ViewName, t.RequireAcknowledgement });

            modelBuilder.Entity<AlarmTriggerAction>().HasIndex(a => a.CreatedAtUtc);
            modelBuilder.Entity<AlarmTriggerAction>().HasIndex(a => new { a.AlarmTriggerId, a.Type, a.CreatedAtUtc });
            // Supports lookups of a trigger's actions by type and value, such as comments or
            // acknowledgements.
            modelBuilder.Entity<AlarmTriggerAction>().HasIndex(a => new { a.AlarmTriggerId, a.Type, a.Value });

            // Each limit name occurs at most once per trigger.
            modelBuilder.Entity<AlarmTriggerLimit>().HasIndex(l => new { l.AlarmTriggerId, l.LimitName }).IsUnique();

            // History rows outlive their document: the delete clears DocumentId.
            modelBuilder.Entity<DocumentHistory>().HasOne(h => h.Document).WithMany(d => d.DocumentHistories)
                .HasForeignKey(h => h.DocumentId).OnDelete(DeleteBehavior.SetNull);
            // Run history follows the same rule through the document's DocumentRunHistories.
            modelBuilder.Entity<DocumentRunHistory>().HasOne(h => h.Document).WithMany(d => d.DocumentRunHistories)
                .HasForeignKey(h => h.DocumentId).OnDelete(DeleteBehavior.SetNull);
        }
    }
}
