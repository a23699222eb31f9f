/*
 * Loads and saves the Security section of the database-backed configuration. Besides binding typed
 * properties, it offers raw key access: GetOptionByKey reads any Security:key string, and
 * SetOptionByKey writes one and rebinds so the properties match what was stored.
 */
using Microsoft.Extensions.Configuration;
using PELTENOR.Configurations.EntityFramework;
using System;
using Microsoft.Extensions;

namespace PELTENOR.Configurations.Options
{
    public class SecurityOptions
    {
        private readonly IConfiguration _config;

        public bool AuthenticateOnStartup { get; set; }
        public bool AllowPreviousValue { get; set; }
        public int AuthenticationMode { get; set; }
        public string AccessMigrationLog { get; set; }

        public static SecurityOptions Create()
        {
            SharedConfigOptions sharedConfig = SharedConfigOptions.Create();
            IConfiguration config = new ConfigurationBuilder()
              .AddEntityFrameworkConfiguration(sharedConfig.Connections.QWDb, sharedConfig.Connections.DbType)
              .Build();

            return new SecurityOptions(config);
        }

        public SecurityOptions()
        {
            AuthenticationMode = 0;
            AuthenticateOnStartup = false;
            AllowPreviousValue = false;
        }

        public SecurityOptions(IConfiguration config) : this()
        {
            this._config = config ?? throw new ArgumentNullException(nameof(config));
            config.GetSection("Security").Bind(this);
        }

        public void Save()
        {
            if (_config == null)
            {
                throw new InvalidOperationException("Cannot save configuration. You must create it with a configuration object to be able to save values back.");
            }

            // Save writes three properties; AccessMigrationLog is only read by Bind here and
            // reaches the database through SetOptionByKey.
            _config["Security:AuthenticationMode"] = AuthenticationMode.ToString();
            _config["Security:AuthenticateOnStartup"] = AuthenticateOnStartup.ToString();
            _config["Security:AllowPreviousValue"] = AllowPreviousValue.ToString();
        }

        public string GetOptionByKey(string key) 
        {
            // Returns null when no Security value exists for the key; for example
            // GetOptionByKey("AuthenticationMode") reads Security:AuthenticationMode.
            return _config[$"Security:{key}"];
        }

        public void SetOptionByKey(string key, string value)
        {
            // The rebind refreshes the properties after the write; a value that cannot convert,
            // such as "abc" for AuthenticationMode, makes Bind throw after the value is already
            // stored.
            _config[$"Security:{key}"] = value;
            _config.GetSection("Security").Bind(this);
        }
    }
}
