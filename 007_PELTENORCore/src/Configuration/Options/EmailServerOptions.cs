/*
 * Holds email server settings bound from the "EmailServer" section of the database-backed
 * configuration, whose connection comes from the shared INI options. Create wires a save callback
 * that clears the Entity Framework provider's settings cache. The constructor binds the section
 * and then fills DefaultFromAddress from the alternate key "DefautlFromAddress" when it is blank.
 * Save writes every property back, writes the from-address under both keys, and then runs the
 * callback.
 */
using Microsoft.Extensions.Configuration;
using PELTENOR.Core.Configurations;
using System;

namespace PELTENOR.Core.Configuration.Options
{
    public class EmailServerOptions
    {
        private const string ConfigSection = "EmailServer";

        private readonly IConfiguration? _config;
        private readonly Action? _onSave;

        public string? ServerAddress { get; set; }
        public int Port { get; set; }
        public string? Username { get; set; }
        public string? Password { get; set; }
        public bool Enabled { get; set; }
        public bool IgnoreCertificateErrors { get; set; }
        public string? DefaultFromAddress { get; set; }

        public static EmailServerOptions Create()
        {
            var sharedConfig = SharedConfigOptions.Create();

            var config = new ConfigurationBuilder()
                .AddEntityFrameworkConfiguration(sharedConfig.Connections.QWDb, sharedConfig.Connections.DbType)
                .Build();

            return new EmailServerOptions(config, () => { EntityFrameworkConfigurationProvider.ClearSettingsCache(); });
        }

        /// <summary>
        /// These defaults survive only for keys absent from the section: Port stays 587 and Enabled
        /// stays false unless the section sets them.
        /// </summary>
        public EmailServerOptions()
        {
            Port = 587;
            Enabled = false;
        }

        public EmailServerOptions(IConfiguration config, Action onSave) : this()
        {
            _config = config ?? throw new ArgumentNullException(nameof(config));

            _onSave = onSave;

            var section = _config.GetSection(ConfigSection);
            section.Bind(this);

            // Runs after Bind so the fallback applies only when the bound DefaultFromAddress is
            // empty or whitespace.
            Migrate(section);
        }

        private void Migrate(IConfigurationSection section)
        {
            if (string.IsNullOrWhiteSpace(DefaultFromAddress))
            {
                var value = section["DefautlFromAddress"];

                if (!string.IsNullOrWhiteSpace(value))
                {
                    DefaultFromAddress = value;
                }
            }
        }

        public void Save()
        {
            if (_config == null)
            {
                throw new InvalidOperationException("Cannot save configuration. You must create it with a configuration object to be able to save values back.");
            }

            _config[$"{ConfigSection}:{nameof(ServerAddress)}"] = ServerAddress;
            _config[$"{ConfigSection}:{nameof(Port)}"] = Port.ToString();
            _config[$"{ConfigSection}:{nameof(Username)}"] = Username;
            _config[$"{ConfigSection}:{nameof(Password)}"] = Password;
            _config[$"{ConfigSection}:{nameof(Enabled)}"] = Enabled.ToString();
            _config[$"{ConfigSection}:{nameof(DefaultFromAddress)}"] = DefaultFromAddress;
            _config[$"{ConfigSection}:{nameof(IgnoreCertificateErrors)}"] = IgnoreCertificateErrors.ToString();
            // Writing both keys keeps them in step, so code reading either spelling sees the same
            // address.
            _config[$"{ConfigSection}:DefautlFromAddress"] = DefaultFromAddress;

            // Runs last so the cache is cleared only after all values are written; an exception
            // from an earlier write skips it.
            _onSave?.Invoke();
        }
    }
}
