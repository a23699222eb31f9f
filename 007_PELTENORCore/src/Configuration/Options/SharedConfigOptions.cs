/*
 * Reads the shared INI file in the machine's common application data folder and splits it into
 * connection settings and system paths. Connections binds the "Connections" section and, when
 * connection strings are missing, derives MsAccess data sources from the SHAREDPATH key of the
 * "System" section. System binds the "System" section to path properties. AreLogsCentralized
 * re-reads the file on each call.
 */
using Microsoft.Extensions.Configuration;
using System;
using System.IO;

namespace PELTENOR.Core.Configuration.Options
{
    public class SharedConfigOptions
    {
        public SharedConfigConnectionsOptions Connections { get; set; } = null!;
        public SharedConfigSystemOptions System { get; set; } = null!;

        /// <summary>
        /// Returns true when the audit database type is anything but MsAccess. Through the fallback
        /// below, an empty AuditLogsDb forces MsAccess and therefore false.
        /// </summary>
        public static bool AreLogsCentralized()
        {
            return Create().Connections.AuditDbType != PELTENOR.Data.QWDbType.MsAccess;
        }

        public static SharedConfigOptions Create()
        {
            // AddIniFile is called without an optional flag, so a missing file makes Build throw.
            var sharedFile = Path.Combine(global::System.Environment.GetFolderPath(global::System.Environment.SpecialFolder.CommonApplicationData), @"Lorvilor\QW6\QW6SHARED.IQW");

            var config = new ConfigurationBuilder()
                .AddIniFile(sharedFile)
                .Build();

            return new SharedConfigOptions(config);
        }

        public SharedConfigOptions() { }

        public SharedConfigOptions(IConfiguration config) : this()
        {
            this.Connections = new SharedConfigConnectionsOptions(config);
            this.System = new SharedConfigSystemOptions(config);
        }
    }

    public class SharedConfigConnectionsOptions
    {
        private const string ConfigSection = "System";
        private const string ConnectionSection = "Connections";
        private readonly IConfiguration? _config;

        public string? AuditLogsDb { get; set; }
        public string QWDb { get; set; } = string.Empty;
        public PELTENOR.Data.QWDbType DbType { get; set; }
        public PELTENOR.Data.QWDbType AuditDbType { get; set; }

        public SharedConfigConnectionsOptions() { }

        public SharedConfigConnectionsOptions(IConfiguration config) : this()
        {
            _config = config ?? throw new ArgumentNullException(nameof(config));

            _config.GetSection(ConnectionSection).Bind(this);

            var systemSection = _config.GetSection(ConfigSection);

            // Example: with SHAREDPATH "C:\Data" and no QWDb, QWDb becomes "Data
            // Source=C:\Data\QWDATA.QWSDB" and DbType becomes MsAccess, replacing any bound
            // DbType. If SHAREDPATH is missing, Path.Combine throws ArgumentNullException.
            if (string.IsNullOrEmpty(this.QWDb)){
                //This is also hacky. Environmental constansts from QW.Shared strings cant be used here in case we are running in a context where we dont want to depend on the runtime QW.Shared assembly (from other applications outside of QW6)
                string environment = Path.Combine(systemSection["SHAREDPATH"]!, "QWDATA.QWSDB");
                this.QWDb = "Data Source=" + environment;
                this.DbType = PELTENOR.Data.QWDbType.MsAccess;
            }
            
            // This check is independent of the one above, so the audit connection falls back to
            // QWDATA.LOGS.QWSDB in the same folder even when QWDb was configured.
            if (string.IsNullOrEmpty(this.AuditLogsDb)){
                string environment = Path.Combine(systemSection["SHAREDPATH"]!, "QWDATA.LOGS.QWSDB");
                this.AuditLogsDb = "Data Source=" + environment;
                this.AuditDbType = PELTENOR.Data.QWDbType.MsAccess;
            }
        }
    }

    public class SharedConfigSystemOptions
    {
        private const string ConfigSection = "System";

        private readonly IConfiguration? _config;

        public string? GlobalScript { get; set; }
        public string? InstallPath { get; set; }
        public string? SharedPath { get; set; }
        public string? RulesFile { get; set; }
        public string? SecurityFile { get; set; }
        public string? StatsFile { get; set; }
        public string? UnitsFile { get; set; }
        public string? DataPath { get; set; }


        public SharedConfigSystemOptions() { }

        /// <summary>
        /// Configuration keys match case-insensitively, so the INI key SHAREDPATH binds to
        /// SharedPath.
        /// </summary>
        public SharedConfigSystemOptions(IConfiguration config) : this()
        {
            _config = config ?? throw new ArgumentNullException(nameof(config));
            _config.GetSection(ConfigSection).Bind(this);
        }

    }
}
