/*
 * SQLite write failure categories; their names are compared as strings against OperationResult
 * failure codes.
 */
using Dapper;
using Microsoft.Data.Sqlite;
using PELTENOR.Data;
using PELTENOR.Logging;
using PELTENOR.Shared;

namespace PELTENOR.Core.Infrastructure.Data
{
    public enum SQLiteErrorCode
    {
        Unknown,
        BadParameter,
        DatabaseNotFound,
        SQLiteBusy,
        SQLiteLocked,
        NoRowsAffected
    }
}
