/*
 * Binds the System section of the shared INI settings, such as install, shared and data paths and
 * several file names, onto string properties; the parameterless constructor leaves them all null.
 */
using Microsoft.Extensions.Configuration;
using System;
using Microsoft.Extensions;

namespace PELTENOR.Configurations.Options
{
    public class SharedConfigSystemOptions
    {
        private readonly IConfiguration _config;

        public string GlobalScript { get; set; }
        public string InstallPath { get; set; }
        public string SharedPath { get; set; }
        public string RulesFile { get; set; }
        public string SecurityFile { get; set; }
        public string StatsFile { get; set; }
        public string UnitsFile { get; set; }
        public string DataPath { get; set; }

        public SharedConfigSystemOptions()
        { 
        }

        public SharedConfigSystemOptions(IConfiguration config) : this()
        {
            this._config = config ?? throw new ArgumentNullException(nameof(config));
            // An INI key SHAREDPATH fills SharedPath because binding ignores case.
            config.GetSection("System").Bind(this);
        }
    }
}
