/*
 * Loads, reads and writes nullable per-application settings in the "Application" section of a
 * configuration built by the Entity Framework configuration provider for one application path,
 * with the database type fixed to MsAccess. Create builds and binds that configuration, and the
 * static getters call Create on every lookup and pick a property by name. Save pushes the current
 * property values back through the same configuration, so it works only on instances built from
 * one.
 */
using Microsoft.Extensions.Configuration;
using PELTENOR.Core.Configurations;
using PELTENOR.Data;
using System;
using System.Collections.Generic;

namespace PELTENOR.Core.Configuration.Options
{
    public class ApplicationOptions
    {
        private const string ConfigSection = "Application";
        private readonly IConfiguration? _config;

        /// <summary>
        /// Each call builds a new configuration, so values reflect the store at call time rather
        /// than any cached instance.
        /// </summary>
        public static ApplicationOptions Create(string applicationPath)
        {
            var config = new ConfigurationBuilder()
                .AddEntityFrameworkConfigurationForApplication(applicationPath, QWDbType.MsAccess)
                .Build();

            return new ApplicationOptions(config);
        }

        public static int? GetIntOptionValue(string applicationPath, string optionName)
        {
            var options = Create(applicationPath);

            // Keys match case-insensitively, so "recordidentifiervariable" finds the same getter;
            // any name missing from the map throws ArgumentException instead of returning null.
            var map = new Dictionary<string, Func<int?>>(StringComparer.OrdinalIgnoreCase)
            {
                ["RecordIdentifierVariable"] = () => options.RecordIdentifierVariable,
            };

            if (map.TryGetValue(optionName, out var getter))
            {
                return getter();
            }

            throw new ArgumentException("Unknown option name: " + optionName, nameof(optionName));
        }

        public static bool? GetBoolOptionValue(string applicationPath, string optionName)
        {
            var options = Create(applicationPath);

            var map = new Dictionary<string, Func<bool?>>(StringComparer.OrdinalIgnoreCase)
            {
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
        /// All three settings start as null, meaning not set; binding replaces only those whose
        /// keys exist in the section.
        /// </summary>
        public ApplicationOptions()
        {
            this.CellEditMode = null;
            this.RecalculateAlarmsOnEdit = null;
            this.RecordIdentifierVariable = null;
        }

        public ApplicationOptions(IConfiguration config) : this()
        {
            _config = config ?? throw new ArgumentNullException(nameof(config));

            _config.GetSection(ConfigSection).Bind(this);
        }

        public int? RecordIdentifierVariable { get; set; }
        public bool? CellEditMode { get; set; }
        public bool? RecalculateAlarmsOnEdit { get; set; }

        /// <summary>
        /// A null property is written as a null value. Unlike the other option classes here, no
        /// callback runs after writing.
        /// </summary>
        public void Save()
        {
            // Instances from the parameterless constructor have no configuration and always end up
            // here.
            if (_config == null)
            {
                throw new InvalidOperationException("Cannot save configuration. You must create it with a configuration object to be able to save values back.");
            }

            _config[$"{ConfigSection}:{nameof(CellEditMode)}"] = CellEditMode?.ToString();
            _config[$"{ConfigSection}:{nameof(RecalculateAlarmsOnEdit)}"] = RecalculateAlarmsOnEdit?.ToString();
            _config[$"{ConfigSection}:{nameof(RecordIdentifierVariable)}"] = RecordIdentifierVariable?.ToString();
        }
    }
}
