using Microsoft.EntityFrameworkCore;
using Microsoft.Data.Sqlite;
using System.Data.SqlClient;

namespace PELTENOR.Data.Utils
{
    /// <summary>
    /// Database helper methods
    /// </summary>
    public static class DbExtensions
    {
        /// <summary>
        /// Checks an existing update exception to see if it's a unique constraint violation.
        /// </summary>
        /// <param name="ex"></param>
        /// <returns></returns>
        public static bool IsUniqueConstraintViolation(this DbUpdateException ex)
        {
            // EF wraps provider errors, so the innermost exception is needed to see the SQLite or
            // SQL Server error code.
            var baseException = ex.GetBaseException();

            // Check SQLite
            if (baseException is SqliteException sqliteEx)
            {
                // SQLITE_CONSTRAINT covers every constraint failure, including NOT NULL, CHECK and
                // foreign keys, so only the extended unique and primary key codes count.
                return sqliteEx.SqliteExtendedErrorCode == 2067 || sqliteEx.SqliteExtendedErrorCode == 1555; // SQLITE_CONSTRAINT_UNIQUE, SQLITE_CONSTRAINT_PRIMARYKEY
            }

            // Check SQL Server (by exception type if applicable)
            if (baseException is SqlException sqlEx)
            {
                // 2601 is a duplicate in a unique index; 2627 is a primary key or unique
                // constraint violation.
                return sqlEx.Number == 2601 || sqlEx.Number == 2627; // 2601 for unique index, 2627 for PK/unique constraints
            }

            return false;
        }
    }
}
