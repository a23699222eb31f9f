/*
 * Applies pending Entity Framework Core migrations to the application database once per connection
 * string per process, using a static list of handled strings guarded by a lock with a double
 * check. When migrations were applied, a fresh context goes to the type-specific initializer.
 * Errors are logged, not thrown.
 */
using Microsoft.EntityFrameworkCore;
using PELTENOR.Logging;
using System.Collections.Generic;
using System.Linq;

namespace PELTENOR.Data
{
    public class QWApplicationDbMigrator
    {
        private readonly QWLogger _logger = new QWLogger(typeof(QWApplicationDbMigrator));

        private readonly string _connectionString;
        private readonly QWDbType _dbType;

        /// <summary>
        /// Shared by all instances and keyed by exact connection string text, so differently
        /// written strings for one database each count separately.
        /// </summary>
        private static List<string> _initializedDatabases = new List<string>();
        private static object _dbMigrationLock = new object();

        public QWApplicationDbMigrator(string connectionString, QWDbType dbType)
        {
            _connectionString = connectionString;
            _dbType = dbType;
        }

        public void Migrate()
        {
            if (_initializedDatabases.Contains(_connectionString))
            {
                return;
            }

            lock (_dbMigrationLock)
            {
                // Checked again inside the lock because another thread may have finished migrating
                // while this one waited.
                if (_initializedDatabases.Contains(_connectionString))
                {
                    return;
                }

                DoDatabaseMigrations();
                // Recorded even after a failure, since errors are caught below, so a failed
                // database is not retried in this process.
                _initializedDatabases.Add(_connectionString);
            }
        }

        private void DoDatabaseMigrations()
        {
            try
            {
                using (var dbContext = QWDbContextFactory.CreateApplication(_connectionString, _dbType, false, false))
                {
                    if (!dbContext.Database.GetPendingMigrations().Any())
                    {
                        // This return also skips the initializer, so OnDatabaseMigrated runs only
                        // when migrations were applied.
                        return;
                    }

                    dbContext.Database.Migrate();
                    dbContext.Database.CloseConnection();
                }

                using (var dbContext = QWDbContextFactory.CreateApplication(_connectionString, _dbType, false, false))
                {
                    QWDbContextFactory.GetInitializer(_dbType).OnDatabaseMigrated(dbContext);
                }
            }
            catch (System.Exception ex)
            {
                _logger.LogError(ex, "[{name}], Error running database migrations.", nameof(DoDatabaseMigrations));
            }
        }
    }
}
