/*
 * Serves configuration key/value pairs from the Settings table of a database context, and opens a
 * fresh context for each load and each write. Load reads every row into the in-memory dictionary.
 * Set updates that dictionary and then inserts or updates the matching row, so values assigned
 * through IConfiguration are stored in the database.
 */
using Microsoft.Extensions.Configuration;
using PELTENOR.Data;
using PELTENOR.Data.Models;

namespace PELTENOR.Configurations.EntityFramework
{
    public sealed class EntityFrameworkConfigurationProvider : ConfigurationProvider
    {
        private readonly string _connectionString;
        private readonly QWDbType _dbType;

        public EntityFrameworkConfigurationProvider(string connectionString, QWDbType dbType) 
        {
            this._connectionString = connectionString;
            this._dbType = dbType;
        }

        public override void Set(string key, string value)
        {
            // The in-memory value changes first, so readers see it even if the database write
            // below throws.
            base.Set(key, value);

            using (QWDbContext dbContext = QWDbContextFactory.Create(this._connectionString, this._dbType, false))
            {
                // Find looks up the row by primary key using the configuration key; an existing
                // row is updated, otherwise a new row named by the key is inserted.
                Setting configurationValue = dbContext.Settings.Find(key);

                if (configurationValue != null)
                {
                    configurationValue.Value = value;
                    dbContext.Settings.Update(configurationValue);
                    dbContext.SaveChanges();
                }
                else 
                {
                    dbContext.Settings.Add(new Setting { Name = key, Value = value });
                    dbContext.SaveChanges();
                }
            }
        }

        public override void Load()
        {
            using (QWDbContext dbContext = QWDbContextFactory.Create(this._connectionString, this._dbType, readOnly: true))
            {
                foreach (Setting configurationValue in dbContext.Settings)
                {
                    // Row names become keys as stored, so a name like Global:EnablePreviewFeatures
                    // falls under the Global section; names differing only in case collide, and
                    // the last row read wins.
                    base.Data[configurationValue.Name] = configurationValue.Value;
                }
            }
        }
    }
}
