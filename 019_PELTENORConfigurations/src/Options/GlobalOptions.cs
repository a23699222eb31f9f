/*
 * Loads the Global section of the database-backed configuration into two flags and saves them
 * back. Create finds the database through the shared INI settings, and the configuration
 * constructor binds over the defaults set in the parameterless constructor.
 */
using Microsoft.Extensions.Configuration;
using PELTENOR.Configurations.EntityFramework;
using System;
using System.ComponentModel.DataAnnotations.Schema;
using Microsoft.Extensions;

namespace PELTENOR.Configurations.Options
{
    public class GlobalOptions
    {
        private readonly IConfiguration _config;

        public bool EnablePreviewFeatures { get; set; }
        public bool NotifyWorkstationWhenSchemaChanges { get; set; }

        public static GlobalOptions Create()
        {
            SharedConfigOptions sharedConfig = SharedConfigOptions.Create();
            IConfiguration config = new ConfigurationBuilder()
              .AddEntityFrameworkConfiguration(sharedConfig.Connections.QWDb, sharedConfig.Connections.DbType)
              .Build();

            return new GlobalOptions(config);
        }

        public GlobalOptions()
        {
            EnablePreviewFeatures = false;
            // When the database has no Global row for them, schema-change notification defaults to
            // on and preview features default to off.
            NotifyWorkstationWhenSchemaChanges = true;
        }

        public GlobalOptions(IConfiguration config) : this()
        {
            this._config = config ?? throw new ArgumentNullException(nameof(config));
            config.GetSection("Global").Bind(this);
        }

        public void Save()
        {
            if (_config == null)
            {
                throw new InvalidOperationException("Cannot save configuration. You must create it with a configuration object to be able to save values back.");
            }

            // Each assignment triggers its own database write; the booleans are stored as True or
            // False, which Bind parses back on the next load.
            _config["Global:EnablePreviewFeatures"] = EnablePreviewFeatures.ToString();
            _config["Global:NotifyWorkstationWhenSchemaChanges"] = NotifyWorkstationWhenSchemaChanges.ToString();
        }
    }
}
