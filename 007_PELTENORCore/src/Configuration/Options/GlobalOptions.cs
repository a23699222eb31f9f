/*
 * Exposes installation-wide boolean switches bound from the "Global" section of the
 * database-backed configuration, which is located through the shared INI options. Create supplies
 * a save callback that clears the Entity Framework provider's settings cache. GetBoolOptionValue
 * builds a fresh instance per call and selects a property by name. Save writes each switch back as
 * text and then runs the callback.
 */
using Microsoft.Extensions.Configuration;
using PELTENOR.Core.Configurations;
using System;
using System.Collections.Generic;

namespace PELTENOR.Core.Configuration.Options
{
    public class GlobalOptions
    {
        private const string ConfigSection = "Global";
        private readonly Action? _onSave;
        private readonly IConfiguration? _config;

        public static GlobalOptions Create()
        {
            var sharedConfig = SharedConfigOptions.Create();

            var config = new ConfigurationBuilder()
                .AddEntityFrameworkConfiguration(sharedConfig.Connections.QWDb, sharedConfig.Connections.DbType)
                .Build();

            return new GlobalOptions(config, () => { EntityFrameworkConfigurationProvider.ClearSettingsCache(); });
        }

        /// <summary>
        /// Every call re-reads the shared INI file and the configuration store through Create.
        /// Names match case-insensitively, and an unknown name throws ArgumentException rather than
        /// returning false.
        /// </summary>
        public static bool GetBoolOptionValue(string optionName)
        {
            var options = Create();

            var map = new Dictionary<string, Func<bool>>(StringComparer.OrdinalIgnoreCase)
            {
                ["EnablePreviewFeatures"] = () => options.EnablePreviewFeatures,
                ["NotifyWorkstationWhenSchemaChanges"] = () => options.NotifyWorkstationWhenSchemaChanges,
                ["EnableAlarms"] = () => options.EnableAlarms,
                ["CellEditMode"] = () => options.CellEditMode,
                ["RecalculateAlarmsOnEdit"] = () => options.RecalculateAlarmsOnEdit,
            };

            if (map.TryGetValue(optionName, out var getter))
            {
                return getter();
            }

            throw new ArgumentException("Unknown option name: " + optionName, nameof(optionName));
        }

        /// <summary>
        /// NotifyWorkstationWhenSchemaChanges and EnableAlarms default to true and the other three
        /// to false. Binding overrides only the keys present in the section.
        /// </summary>
        public GlobalOptions()
        {
            this.EnablePreviewFeatures = false;
            NotifyWorkstationWhenSchemaChanges = true;
            EnableAlarms = true;
            CellEditMode = false;
            RecalculateAlarmsOnEdit = false;
        }

        public GlobalOptions(IConfiguration config, Action onSave) : this()
        {
            _config = config ?? throw new ArgumentNullException(nameof(config));

            _config.GetSection(ConfigSection).Bind(this);
            _onSave = onSave;
        }

        public bool EnablePreviewFeatures { get; set; }
        public bool NotifyWorkstationWhenSchemaChanges { get; set; }
        public bool EnableAlarms { get; set; }
        public bool CellEditMode { get; set; }
        public bool RecalculateAlarmsOnEdit { get; set; }

        /// <summary>
        /// bool.ToString writes "True" or "False". The callback runs only after all five keys are
        /// set and is skipped when a write throws. Instances from the parameterless constructor
        /// have no configuration and throw here.
        /// </summary>
        public void Save()
        {
            if (_config == null)
            {
                throw new InvalidOperationException("Cannot save configuration. You must create it with a configuration object to be able to save values back.");
            }

            _config[$"{ConfigSection}:{nameof(EnablePreviewFeatures)}"] = EnablePreviewFeatures.ToString();
            _config[$"{ConfigSection}:{nameof(NotifyWorkstationWhenSchemaChanges)}"] = NotifyWorkstationWhenSchemaChanges.ToString();
            _config[$"{ConfigSection}:{nameof(EnableAlarms)}"] = EnableAlarms.ToString();
            _config[$"{ConfigSection}:{nameof(CellEditMode)}"] = CellEditMode.ToString();
            _config[$"{ConfigSection}:{nameof(RecalculateAlarmsOnEdit)}"] = RecalculateAlarmsOnEdit.ToString();

            _onSave?.Invoke();
        }
    }
}
