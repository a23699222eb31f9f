/*
 * Loads email server settings from the EmailServer section of the database-backed configuration
 * and writes them back. Create reads the shared INI file to find the database, builds a
 * configuration from it, and binds the section onto this object. Save then assigns each property
 * through the same configuration, which passes every value to the database provider's Set.
 */
using Microsoft.Extensions.Configuration;
using PELTENOR.Configurations.EntityFramework;
using System;
using System.ComponentModel.DataAnnotations.Schema;
using Microsoft.Extensions;

namespace PELTENOR.Configurations.Options
{
    public class EmailServerOptions
    {
        private readonly IConfiguration _config;

        public string ServerAddress { get; set; }
        public int Port { get; set; }
        public string Username { get; set; }
        public string Password { get; set; }
        public bool Enabled { get; set; }
        public bool IgnoreCertificateErrors { get; set; }
        public string DefautlFromAddress { get; set; }

        public static EmailServerOptions Create()
        {
            SharedConfigOptions sharedConfig = SharedConfigOptions.Create();
            IConfiguration config = new ConfigurationBuilder()
              .AddEntityFrameworkConfiguration(sharedConfig.Connections.QWDb, sharedConfig.Connections.DbType)
              .Build();

            return new EmailServerOptions(config);
        }

        public EmailServerOptions()
        {
            // Bind only overwrites properties it finds values for, so these defaults stay in force
            // for any key missing from the section; the configuration constructor runs this one
            // first.
            Port = 587;
            Enabled = false;
        }

        public EmailServerOptions(IConfiguration config) : this()
        {
            this._config = config ?? throw new ArgumentNullException(nameof(config));
            config.GetSection("EmailServer").Bind(this);
        }

        public void Save()
        {
            // Only objects built with a configuration can save, because the parameterless
            // constructor leaves _config null.
            if (_config == null)
            {
                throw new InvalidOperationException("Cannot save configuration. You must create it with a configuration object to be able to save values back.");
            }

            _config["EmailServer:ServerAddress"] = ServerAddress;
            _config["EmailServer:Port"] = Port.ToString();
            _config["EmailServer:Username"] = Username;
            _config["EmailServer:Password"] = Password;
            _config["EmailServer:Enabled"] = Enabled.ToString();
            _config["EmailServer:DefautlFromAddress"] = DefautlFromAddress;
            _config["EmailServer:IgnoreCertificateErrors"] = IgnoreCertificateErrors.ToString();
        }
    }
}
