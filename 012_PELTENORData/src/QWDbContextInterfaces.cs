using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.ChangeTracking;
using Microsoft.EntityFrameworkCore.Infrastructure;
using Microsoft.EntityFrameworkCore.Metadata;
using Microsoft.EntityFrameworkCore.Metadata.Builders;
using Microsoft.EntityFrameworkCore.Migrations;
using Microsoft.EntityFrameworkCore.Storage;
using Microsoft.Extensions.Logging;
using System.Collections.Concurrent;
using System.Data.Common;

namespace PELTENOR.Data
{
    /// <summary>
    /// An enumeration of the PELTENOR Databases used by the application.
    /// The order in which the databases are listed is the order in which they are migrated.
    /// Database of type "Shared" (0) are migrated and backed-up first. They can be merged if not in use
    /// </summary>
    public enum QWDatabases
    {
        /// <summary>
        /// Migration order follows these values, so Shared must stay lowest to be migrated and
        /// backed up before Application.
        /// </summary>
        Shared = 0,
        Application = 1
    }

    /// <summary>
    /// QWDatabaseType indicates the database server type. Sqlite is the default.
    /// </summary>
    public enum QWDbType
    {
        /// <summary>
        /// Sqlite is 0, so an unset DatabaseType defaults to Sqlite.
        /// </summary>
        Sqlite = 0,
        SqlServer,
        InMemory,
        /// <summary>
        /// The local SQLite file (the name is kept from the Access days); audit logs of this type
        /// live beside the application.
        /// </summary>
        MsAccess
    }

    public interface IQWDbContext
    {
        string ConnectionString { get; set; }
        QWDbType DatabaseType { get; set; }
        bool ReadOnly { get; }
        bool DatabaseExists();
        bool EnsureCanCreateReadWriteConnections();
        bool AllowLocalCaching { get;}
    }

    public interface IQWDbContextInitializer
    {
        void ConfigureConnection(IQWDbContext context, DbContextOptionsBuilder optionsBuilder);
        bool EnsureCanCreateReadWriteConnections(IQWDbContext context);
        bool DatabaseExists(IQWDbContext context);
        /// <summary>
        /// Called after migration so post-migration setup can run against the context that was
        /// migrated.
        /// </summary>
        void OnDatabaseMigrated(QWBaseDBContext context);
        void SetIgnoreCaseOnTextProperties<T>(EntityTypeBuilder<T> builder) where T : class;
        /// <summary>
        /// The optional suffix lets one database have more than one lock file.
        /// </summary>
        string GetDatabaseLockFilePath(IQWDbContext context, string suffix = null);
        bool ShouldEnforceSingleWriter(IQWDbContext context);
    }

    public interface IQWSaveChangesInterceptor
    {
        /// <summary>
        /// Called before the save runs and OnChangesSaved after it succeeds, so implementations can
        /// pair work across the two calls.
        /// </summary>
        void OnSavingChanges(QWBaseDBContext context);

        void OnChangesSaved(QWBaseDBContext context);
    }


}
