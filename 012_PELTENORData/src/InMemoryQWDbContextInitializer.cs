/*
 * Adapts database setup to the Entity Framework in-memory provider. The context's connection
 * string becomes the in-memory database name. The existence and connection checks always report
 * true, single-writer enforcement is always off, and the migration and text-case hooks do nothing.
 */
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Metadata.Builders;
using PELTENOR.Logging;

namespace PELTENOR.Data
{
    public partial class InMemoryQWDbContextInitializer : IQWDbContextInitializer
    {
        private static readonly QWLogger _logger = new(typeof(InMemoryQWDbContextInitializer));

        public void ConfigureConnection(IQWDbContext context, DbContextOptionsBuilder optionsBuilder)
        {
            _logger.LogDebug("Configuring InMemory connection : {ConnectionString}", context.ConnectionString);
            // The connection string is used as the name of the in-memory database rather than
            // parsed.
            optionsBuilder.UseInMemoryDatabase(context.ConnectionString);
        }

        public bool DatabaseExists(IQWDbContext context)
        {
            return true;
        }

        public bool EnsureCanCreateReadWriteConnections(IQWDbContext context)
        {
            return true;
        }

        public void OnDatabaseMigrated(QWBaseDBContext context)
        {
        }

        /// <summary>
        /// Left empty, so text columns keep the in-memory provider's default comparison.
        /// </summary>
        public void SetIgnoreCaseOnTextProperties<T>(EntityTypeBuilder<T> builder) where T : class
        {
        }

        public bool ShouldEnforceSingleWriter(IQWDbContext context)
        {
            return false;
        }
    }
}
