/*
 * Migrates the two databases named in the shared settings, the main one first and then the audit
 * logs one, logging each stage. Each migrator receives a connection string, a database type and a
 * factory that builds a fresh context.
 */
using PELTENOR.Core.Configuration.Options;
using PELTENOR.Core.Data;

namespace PELTENOR.PostInstallTasks
{
    public class DBMaintenanceTask : BasePostInstallTask
    {
        public static DBMaintenanceTask Instance { get; } = new DBMaintenanceTask();

        public override bool RequireUI() => false;

        public override bool Run()
        {
            Log("Starting DB maintenance task.");

            //Read the Settings file for app connection stirngs
            SharedConfigOptions config = SharedConfigOptions.Create();

            Log("Running maintenance on QWDb.");
            // An exception from Migrate is not caught here; callers log it and record a failure,
            // and the audit database is then left unmigrated.
            QWDbMigrator qwMigrator = new QWDbMigrator(config.Connections.QWDb, config.Connections.DbType, () => new Data.QWDbContext(config.Connections.QWDb, config.Connections.DbType, false));
            qwMigrator.Migrate();
            Log("Running maintenance on AuditLogsDb.");
            QWDbMigrator auditMigrator = new QWDbMigrator(config.Connections.AuditLogsDb, config.Connections.AuditDbType, () => new Data.QWAuditLogsDbContext(config.Connections.AuditLogsDb, config.Connections.AuditDbType, false));
            auditMigrator.Migrate();
            Log("DB maintenance task completed.");

            return true;
        }

        /// <summary>
        /// Ignores the history check, so this task is eligible on every run, even after LogSuccess
        /// recorded it.
        /// </summary>
        public override bool CanTaskRun() => true;
    }
}
