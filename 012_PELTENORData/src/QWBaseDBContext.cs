using Microsoft.EntityFrameworkCore;
using PELTENOR.Logging;
using System;
using System.Collections.Generic;

namespace PELTENOR.Data
{
    /// <summary>
    /// Base of the PELTENOR contexts. The initializer of the database type configures the
    /// connection, and the save interceptors run around SaveChanges.
    /// </summary>
    public abstract class QWBaseDBContext : DbContext, IQWDbContext
    {
        private static readonly QWLogger _baseLogger = new QWLogger(typeof(QWBaseDBContext));
        private readonly List<IQWSaveChangesInterceptor> _saveChangesInterceptors = new List<IQWSaveChangesInterceptor>();

        protected QWBaseDBContext()
        {
        }

        protected QWBaseDBContext(string connectionString, QWDbType dbType, bool readOnly)
        {
            ConnectionString = connectionString;
            DatabaseType = dbType;
            ReadOnly = readOnly;
        }

        public string ConnectionString { get; set; }

        public QWDbType DatabaseType { get; set; }

        public bool ReadOnly { get; }

        public virtual bool AllowLocalCaching => true;

        public static IQWDbContextInitializer GetInitializer(QWDbType dbType) => dbType switch
        {
            QWDbType.SqlServer => new SqlServerQWDbContextInitializer(),
            QWDbType.InMemory => new InMemoryQWDbContextInitializer(),
            // Sqlite and MsAccess (the local SQLite file) share the SQLite initializer.
            _ => new SqliteQWDbContextInitializer()
        };

        public IQWDbContextInitializer GetInitializer() => GetInitializer(DatabaseType);

        protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
        {
            GetInitializer().ConfigureConnection(this, optionsBuilder);
        }

        public bool DatabaseExists() => GetInitializer().DatabaseExists(this);

        public bool EnsureCanCreateReadWriteConnections() => GetInitializer().EnsureCanCreateReadWriteConnections(this);

        /// <summary>
        /// True when the database exists, opens, and (for a writable context) takes a write.
        /// </summary>
        public bool TryConnection()
        {
            try
            {
                return DatabaseExists() && Database.CanConnect() && (ReadOnly || TestCanCreateWriteConnection());
            }
            catch (Exception ex)
            {
                _baseLogger.LogError(ex, "[{name}] Connection failed.", nameof(TryConnection));
                return false;
            }
        }

        protected virtual bool TestCanCreateWriteConnection() => EnsureCanCreateReadWriteConnections();

        public void UseOnSaveChangesInterceptor(IQWSaveChangesInterceptor interceptor)
        {
            _saveChangesInterceptors.Add(interceptor);
        }

        /// <summary>
        /// The changes are accepted only after OnChangesSaved, so the interceptors still see the
        /// entry states of the save.
        /// </summary>
        public override int SaveChanges(bool acceptAllChangesOnSuccess)
        {
            _saveChangesInterceptors.ForEach(i => i.OnSavingChanges(this));
            var result = base.SaveChanges(false);
            _saveChangesInterceptors.ForEach(i => i.OnChangesSaved(this));
            if (acceptAllChangesOnSuccess) ChangeTracker.AcceptAllChanges();
            return result;
        }
    }
}
