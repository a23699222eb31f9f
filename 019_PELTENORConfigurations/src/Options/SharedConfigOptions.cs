/*
 * Reads the shared INI file from the common application data folder and splits it into connection
 * and system settings, both bound from the same configuration.
 */
using Microsoft.Extensions.Configuration;
using System;
using System.ComponentModel.DataAnnotations.Schema;

namespace PELTENOR.Configurations.Options
{
    public class SharedConfigOptions
    {
        public SharedConfigConnectionsOptions Connections { get; set; }
        public SharedConfigSystemOptions System { get; set; }

        public static SharedConfigOptions Create()
        {
            string configFile = global::System.IO.Path.Combine(global::System.Environment.GetFolderPath(global::System.Environment.SpecialFolder.CommonApplicationData), @"Lorvilor\QW6\QW6SHARED.IQW");
            // AddIniFile marks the file as required, so Build throws if it does not exist; the
            // bracketed INI sections become the Connections and System keys.
            IConfiguration config = new ConfigurationBuilder()
              .AddIniFile(configFile)
              .Build();

            return new SharedConfigOptions(config);
        }

        public SharedConfigOptions()
        {
            
        }

        public SharedConfigOptions(IConfiguration config) : this() 
        {
            this.Connections = new SharedConfigConnectionsOptions(config);
            this.System = new SharedConfigSystemOptions(config);
        }
    }
}
