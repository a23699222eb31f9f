/*
 * Configures Entity Framework Core to use SQL Server, with migrations taken from the
 * PELTENOR.Data.Migration.SqlServer assembly. The connection string is logged only after its
 * password has been masked. The post-migration and case-insensitivity hooks do nothing here, and
 * single-writer enforcement is always switched off.
 */
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Metadata.Builders;
using Microsoft.EntityFrameworkCore.Storage;
using PELTENOR.Logging;
using System;
using System.Data.SqlClient;

namespace PELTENOR.Data
{
    /// <summary>
    /// Stub class to provide expected methods for using SQL Server in the future.
    /// </summary>
    public partial class SqlServerQWDbContextInitializer
        : IQWDbContextInitializer
    {
        private static readonly QWLogger _logger = new QWLogger(typeof(SqlServerQWDbContextInitializer));

        #region ConfigureConnection
        /// <summary>
        /// Configures connection details. This is required due to differences in implementations.
        /// </summary>
        /// <param name="context"></param>
        /// <param name="optionsBuilder"></param>
        public void ConfigureConnection(IQWDbContext context, DbContextOptionsBuilder optionsBuilder)
        {
            // The connection string is passed through HidePassword first, so the debug log never
            // holds the raw password.
            _logger.LogDebug("Configuring SqlServer connection : {ConnectionString}", HidePassword(context.ConnectionString));
            optionsBuilder.UseSqlServer(context.ConnectionString, x => x.MigrationsAssembly("PELTENOR.Data.Migration.SqlServer"));
        }

        /// <summary>
        /// Returns a loggable copy of the connection string, rebuilt with any password replaced by
        /// asterisks.
        /// </summary>
        private static string HidePassword(string? connectionString)
        {
            try
            {
                var builder = new SqlConnectionStringBuilder(connectionString);
                // Only a non-empty password is masked, so a string without one comes back
                // unchanged apart from the builder's normalised formatting.
                if (!string.IsNullOrEmpty(builder.Password)) builder.Password = "*****";
                return builder.ToString();
            }
            catch (Exception)
            {
                // When the string can't be parsed, none of it is logged, rather than risking an
                // unmasked password.
                return "[hidden]";
            }
        }
        #endregion ConfigureConnection

        #region OnDatabaseMigrated
        /// <inheritdoc />
        public void OnDatabaseMigrated(QWBaseDBContext context)
        {
            //No additional processing needed.
        }
        #endregion OnDatabaseMigrated

        #region SetIgnoreCase
        /// <inheritdoc />
        public void SetIgnoreCaseOnTextProperties<T>(EntityTypeBuilder<T> builder) where T : class
        {
            //No additional processing needed.
        }
        #endregion SetIgnoreCase

        #region ShouldEnforceSingleWriter
        /// <inheritdoc />
        public bool ShouldEnforceSingleWriter(IQWDbContext context)
        {
            // Always false, unlike the SQLite initializer, which returns true for an existing
            // database file.
            return false;
        }
        #endregion ShouldEnforceSingleWriter
    }
}
