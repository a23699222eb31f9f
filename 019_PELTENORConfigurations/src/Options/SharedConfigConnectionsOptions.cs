/*
 * Binds the Connections section of the shared INI settings and, when no connection string is
 * given, falls back to a SQLite file in the shared folder.
 */
using Microsoft.Extensions.Configuration;
using PELTENOR.Data;
using System;
using System.IO;
using Microsoft.Extensions;

namespace PELTENOR.Configurations.Options
{
    public class SharedConfigConnectionsOptions
    {
        public string QWDb { get; set; }
        public QWDbType DbType { get; set; }

        private IConfiguration _config;

        public SharedConfigConnectionsOptions()
        {

        }

        public SharedConfigConnectionsOptions(IConfiguration config) : this()
        {
            this._config = config ?? throw new ArgumentNullException(nameof(config));
            config.GetSection("Connections").Bind(this);

            if (String.IsNullOrEmpty(this.QWDb))
            {
                // With SHAREDPATH set to C:\Shared this yields Data Source=C:\Shared\QWDATA.QWSDB;
                // if SHAREDPATH is missing, Path.Combine throws.
                string systemFilesFolder = this._config.GetSection("System")["SHAREDPATH"];
                string qwsdbFile = Path.Combine(systemFilesFolder, "QWDATA.QWSDB");
                this.QWDb = $"Data Source={qwsdbFile}";
                this.DbType = QWDbType.SQLite;
            }
        }
    }
}
