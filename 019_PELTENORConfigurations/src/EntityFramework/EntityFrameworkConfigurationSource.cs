/*
 * Holds the connection string and database type, and each Build call hands them to a new
 * database-backed configuration provider; the builder argument is not used.
 */
using Microsoft.Extensions.Configuration;
using PELTENOR.Data;

namespace PELTENOR.Configurations.EntityFramework
{
    public sealed class EntityFrameworkConfigurationSource : IConfigurationSource
    {
        private readonly string _connectionString;
        private readonly QWDbType _dbType;

        public EntityFrameworkConfigurationSource(string connectionString, QWDbType dbType) 
        {
            this._connectionString = connectionString;
            this._dbType = dbType;
        }

        public IConfigurationProvider Build(IConfigurationBuilder builder)
        {
            return new EntityFrameworkConfigurationProvider(this._connectionString, this._dbType);
        }
    }
}
