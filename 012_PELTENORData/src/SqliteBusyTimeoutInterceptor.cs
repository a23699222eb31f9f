using Microsoft.EntityFrameworkCore.Diagnostics;
using System.Data.Common;
using System.Threading;
using System.Threading.Tasks;

namespace PELTENOR.Data
{
    /// <summary>
    /// Adds a busy timeout to the SQLite connection. There are situations where SQLite
    /// will cause issues with PELTENOR accessing the database. This timeout provides some extra
    /// protection around that. By default this is set to 10 seconds (10,000 milliseconds).
    /// 
    /// It also forces the journaling to DELETE (to avoid WAL) and the sync mode to FULL.
    /// </summary>
    public class SqliteBusyTimeoutInterceptor : DbConnectionInterceptor
    {

        /// <inheritdoc />
        public override async Task ConnectionOpenedAsync(
            DbConnection connection,
            ConnectionEndEventData eventData,
            CancellationToken cancellationToken = default)
        {
            using var command = connection.CreateCommand();
            // DELETE journaling avoids WAL side files, FULL sync flushes on every commit, and a
            // 10000 ms busy timeout lets SQLite wait for a lock instead of failing at once with a
            // busy error.
            command.CommandText = @"
                    PRAGMA journal_mode = DELETE;
                    PRAGMA synchronous = FULL;
                    PRAGMA busy_timeout = 10000;";
            await command.ExecuteNonQueryAsync(cancellationToken).ConfigureAwait(false);

            await base.ConnectionOpenedAsync(connection, eventData, cancellationToken).ConfigureAwait(false);
        }

        /// <inheritdoc />
        public override void ConnectionOpened(DbConnection connection, ConnectionEndEventData eventData)
        {
            using var command = connection.CreateCommand();
            command.CommandText = @"
                    PRAGMA journal_mode = DELETE;
                    PRAGMA synchronous = FULL;
                    PRAGMA busy_timeout = 10000;";
            command.ExecuteNonQuery();

            base.ConnectionOpened(connection, eventData);
        }
    }
}
