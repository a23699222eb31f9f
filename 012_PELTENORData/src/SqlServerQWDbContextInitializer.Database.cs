using Microsoft.EntityFrameworkCore;
using System.Data.SqlClient;
using System.IO;

namespace PELTENOR.Data
{
    public partial class SqlServerQWDbContextInitializer
    {
        /// <inheritdoc />
        public bool DatabaseExists(IQWDbContext context)
        {
            return context is DbContext db && db.Database.CanConnect();
        }

        /// <summary>
        /// SQL Server takes writes from any connection that reaches it; only a read-only context
        /// is refused.
        /// </summary>
        public bool EnsureCanCreateReadWriteConnections(IQWDbContext context)
        {
            return !context.ReadOnly && DatabaseExists(context);
        }

        /// <summary>
        /// A server database has no file beside it, so its lock file (used while migrating) goes
        /// to the temp folder, named after the server and the database.
        /// </summary>
        public string GetDatabaseLockFilePath(IQWDbContext context, string suffix = null)
        {
            var builder = new SqlConnectionStringBuilder(context.ConnectionString);
            var name = string.Join("_", $"{builder.DataSource}.{builder.InitialCatalog}".Split(Path.GetInvalidFileNameChars()));
            return Path.Combine(Path.GetTempPath(), $"{name}.{(string.IsNullOrEmpty(suffix) ? "lock" : suffix)}");
        }
    }
}
