using PELTENOR.Logging;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using Dapper;

using Microsoft.Data.Sqlite;

namespace PELTENOR.Core.Infrastructure.Data
{
    public static class SqliteMerge
    {
        /// <summary>
        /// swallowExceptions is false here so logging failures surface rather than being hidden
        /// during a merge.
        /// </summary>
        private static readonly QWLogger _logger = new QWLogger(typeof(SqliteMerge), swallowExceptions: false);
        /// <summary>
        /// Merges an external SQLite .db file into the target database using SQLite's native ATTACH + INSERT approach.
        /// 
        /// Migration process:
        /// 1. Discover common tables (tables that exist in BOTH source and target).
        /// 2. For each common table, find shared columns (same name, ignoring hidden/generated).
        /// 3. INSERT OR IGNORE via ATTACH + INSERT SELECT with explicit column lists.
        /// 4. Check for foreign key violations via PRAGMA foreign_key_check.
        /// 
        /// The target database is NEVER pre-created by this method. If the target doesn't exist,
        /// the caller must create it first.
        /// </summary>
        /// <param name="targetDb">Full path to the target (existing) SQLite database file.</param>
        /// <param name="sourceDb">Full path to the source SQLite database file to merge data from.</param>
        public static void MergeDatabases(string targetDb, string sourceDb)
        {
            _logger.LogInfo("[{name}] Merging source database '{source}' into target database '{target}'.", nameof(MergeDatabases), sourceDb, targetDb);

            if (!File.Exists(targetDb))
            {
                throw new FileNotFoundException("Target database not found: " + targetDb, targetDb);
            }
            if (!File.Exists(sourceDb))
            {
                throw new FileNotFoundException("Source database not found: " + sourceDb, sourceDb);
            }

            var csb = new SqliteConnectionStringBuilder
            {
                DataSource = targetDb,
                Mode = SqliteOpenMode.ReadWrite,
                Cache = SqliteCacheMode.Shared
            };

            using (var conn = new SqliteConnection(csb.ToString()))
            {
                conn.Open();

                // Defensive pragmas
                _ = conn.Execute("PRAGMA busy_timeout = 5000;");
                // Critical to avoid ordering/parent-child FK failures during cross-table inserts
                _ = conn.Execute("PRAGMA foreign_keys = OFF;");

                // Attach source DB
                _ = conn.Execute("ATTACH DATABASE @srcPath AS src;", new { srcPath = sourceDb });

                try
                {
                    // Every insert and the FK check share one transaction, so a failure in any
                    // table leaves the target unchanged.
                    using (var tx = conn.BeginTransaction(IsolationLevel.Serializable))
                    {
                        try
                        {
                            // Discover common tables (exist in both source and target)
                            var tables = conn.Query<string>(@"SELECT name
                                  FROM src.sqlite_master
                                  WHERE type='table'
                                    AND name NOT LIKE 'sqlite_%';", transaction: tx)
                                .ToList();

                            // Tables are processed in source catalog order; this works only
                            // because foreign key enforcement is off until the final check.
                            foreach (var table in tables)
                            {
                                bool existsInTarget = conn.ExecuteScalar<long>(@"SELECT COUNT(1)
                                      FROM main.sqlite_master
                                      WHERE type='table' AND name=@name;",
                                    new { name = table }, transaction: tx) != 0;

                                if (!existsInTarget)
                                {
                                    // Source-only tables are skipped (caller is responsible for schema alignment)
                                    continue;
                                }

                                // Get common columns by name, ignoring hidden/generated columns
                                // PRAGMA pragma_table_xinfo exposes: name, type, notnull, dflt_value, pk, hidden
                                // hidden: 0=normal, 1=hidden (virtual table column), 2/3=generated column
                                var commonColumns = GetCommonColumns(conn, table, tx);

                                if (commonColumns.Count == 0)
                                {
                                    // No compatible columns — skip silently
                                    continue;
                                }

                                var quotedTable = QuoteIdent(table);
                                var colList = string.Join(", ", commonColumns.Select(QuoteIdent));

                                // INSERT OR IGNORE with explicit source column list
                                var sql = $@"INSERT OR IGNORE INTO main.{quotedTable} ({colList})
                               SELECT {colList}
                               FROM src.{quotedTable};";

                                _ = conn.Execute(sql, transaction: tx);
                            }

                            // Validate FK consistency in the merged main DB before commit
                            var fkProblems = conn.Query<dynamic>("PRAGMA foreign_key_check;", transaction: tx)
                                .ToList();
                            if (fkProblems.Count > 0)
                            {
                                throw new InvalidOperationException(
                                    "Foreign key check failed after merge. Merge was rolled back. First issue: " + fkProblems[0]);
                            }

                            tx.Commit();
                        }
                        catch (Exception ex)
                        {
                            _logger.LogError(ex, "[{name}] Error during merge; rolling back transaction.", nameof(MergeDatabases));
                            tx.Rollback();
                            throw;
                        }
                    }
                }
                finally
                {
                    // Always restore connection state even on failure
                    try
                    {
                        // Runs after commit or rollback, when no transaction is open; errors here
                        // are logged but not rethrown so they do not hide the original exception.
                        _ = conn.Execute("PRAGMA foreign_keys = ON;");
                        _ = conn.Execute("DETACH DATABASE src;");
                    }
                    catch (Exception ex)
                    {
                        _logger.LogError(ex, "[{name}] Error during cleanup after merge.", nameof(MergeDatabases));
                    }
                }
            }
        }
        /// <summary>
        /// Gets columns that exist in BOTH source and target tables by name,
        /// ignoring hidden/generated columns (e.g., virtual table hidden columns, GENERATED ALWAYS columns).
        /// </summary>
        private static List<string> GetCommonColumns(SqliteConnection connection, string table, IDbTransaction tx)
        {
            var quotedTable = QuoteIdent(table);

            // pragma_table_xinfo exposes: cid, name, type, notnull, dflt_value, pk, hidden
            // hidden: 0 = normal, 1 = hidden (virtual table column), 2/3 = generated
            // We ignore hidden columns since they are not inserted directly and will be re-derived.
            var srcCols = connection.Query<ColumnInfo>($"SELECT name, hidden FROM src.pragma_table_xinfo({quotedTable});", transaction: tx)
                                      .Where(c => c.Hidden == 0)
                                      .Select(c => c.Name)
                                      .ToHashSet(StringComparer.OrdinalIgnoreCase);

            var mainCols = connection.Query<ColumnInfo>($"SELECT name, hidden FROM main.pragma_table_xinfo({quotedTable});", transaction: tx)
                                    .Where(c => c.Hidden == 0)
                                    .Select(c => c.Name)
                                    .ToHashSet(StringComparer.OrdinalIgnoreCase);

            return srcCols.Intersect(mainCols, StringComparer.OrdinalIgnoreCase).ToList();
        }

        private sealed class ColumnInfo
        {
            public string Name { get; set; } = "";
            public int Hidden { get; set; }
        }

        private static string QuoteIdent(string ident)
        {
            if (ident == null)
            {
                throw new ArgumentNullException(nameof(ident));
            }

            // Doubling embedded double quotes makes any table or column name safe to splice into
            // the generated SQL as an identifier.
            return "\"" + ident.Replace("\"", "\"\"") + "\"";
        }
    }
}
