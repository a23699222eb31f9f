/*
 * Adds the database-backed configuration source to a configuration builder, passing connection
 * string and database type through, and returns the builder for chaining.
 */
using Microsoft.Extensions.Configuration;
using PELTENOR.Data;

namespace PELTENOR.Configurations.EntityFramework
{
    public static class EntityFrameworkConfigurationExtensions 
    {
        public static IConfigurationBuilder AddEntityFrameworkConfiguration(this IConfigurationBuilder builder, string connectionString, QWDbType dbType)
        {
          return builder.Add(new EntityFrameworkConfigurationSource(connectionString, dbType));
        }
    }
}
