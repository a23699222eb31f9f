/*
 * Binds security settings from the "Security" section of the database-backed configuration and
 * writes them back on Save. It then runs a callback that, for instances built through Create,
 * clears the Entity Framework provider's settings cache. Besides the typed properties, it offers
 * raw key reads and writes within the section.
 */
using Microsoft.Extensions.Configuration;
using PELTENOR.Core.Configurations;
using PELTENOR.Shared;
using System;

namespace PELTENOR.Core.Configuration.Options
{
    public class SecurityOptions
    {
        private const string ConfigSection = "Security";
        private readonly Action? _onSave;
        private readonly IConfiguration? _config;

        public static SecurityOptions Create()
        {
            var sharedConfig = SharedConfigOptions.Create();

            var config = new ConfigurationBuilder()
                .AddEntityFrameworkConfiguration(sharedConfig.Connections.QWDb, sharedConfig.Connections.DbType)
                .Build();

            return new SecurityOptions(config, () => { EntityFrameworkConfigurationProvider.ClearSettingsCache(); });
        }

        public SecurityOptions()
        {
            // AuthenticationMode holds the integer value of the enum constant, and Save writes
            // that number, so the section stores a number rather than the constant's name.
            this.AuthenticationMode = (int)SecurityAuthenticationModeConstants.Basic;
            this.AuthenticateOnStartup = false;
            this.AllowPreviousValue = false;
            this.AllowAdminOverrideProtectedFields = false;
        }

        public SecurityOptions(IConfiguration config, Action onSave) : this()
        {
            _config = config ?? throw new ArgumentNullException(nameof(config));

            _onSave = onSave;

            _config.GetSection(ConfigSection).Bind(this);
        }

        public bool AuthenticateOnStartup { get; set; }
        public bool AllowPreviousValue { get; set; }
        public int AuthenticationMode { get; set; }
        public bool AllowAdminOverrideProtectedFields { get; set; }
        public string? AccessMigrationLog { get; set; }

        public void Save()
        {
            if (_config == null)
            {
                throw new InvalidOperationException("Cannot save configuration. You must create it with a configuration object to be able to save values back.");
            }

            _config[$"{ConfigSection}:{nameof(AuthenticationMode)}"] = AuthenticationMode.ToString();
            _config[$"{ConfigSection}:{nameof(AuthenticateOnStartup)}"] = AuthenticateOnStartup.ToString();
            _config[$"{ConfigSection}:{nameof(AllowPreviousValue)}"] = AllowPreviousValue.ToString();
            _config[$"{ConfigSection}:{nameof(AllowAdminOverrideProtectedFields)}"] = AllowAdminOverrideProtectedFields.ToString();

            // The same AuthenticateOnStartup value is also written under the key
            // "AuthenticateOnSartup", so readers of either key agree.
            _config[$"{ConfigSection}:AuthenticateOnSartup"] = AuthenticateOnStartup.ToString();

            _onSave?.Invoke();
        }

        /// <summary>
        /// Returns the raw string stored under "Security:" plus the given key, or null when it is
        /// absent. It requires an instance built with a configuration.
        /// </summary>
        public string? GetOptionByKey(string key)
        {
            return _config![$"{ConfigSection}:{key}"];
        }

        /// <summary>
        /// Rebinding after the write refreshes the typed properties so they match the new raw
        /// value. Unlike Save, no callback runs here.
        /// </summary>
        public void SetOptionByKey(string key, string value)
        {
            _config![$"{ConfigSection}:{key}"] = value;

            _config.GetSection(ConfigSection).Bind(this);
        }
    }
}
