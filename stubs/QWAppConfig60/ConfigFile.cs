// Stands in for the QWAppConfig60 COM library (the old suite's configuration files): ConfigFile,
// SharedConfig, ConfigSection, ConfigProperty, CurrentUserConfigReader/Writer, as our callers use them.
// A file is plain INI text ([SECTION], KEY=value), <folder>/<ProductName>/<ApplicationName>.IQW.
// The folder is a setting: QW_CONFIG_DIR for the machine's files (unset: CommonApplicationData/Lorvilor,
// where 007 and 016 read QW6SHARED.IQW), QW_USER_CONFIG_DIR for the current user's (unset: ApplicationData/Lorvilor).
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace QWAppConfig60
{
    public class ConfigFile
    {
        private readonly List<ConfigSection> _sections = new();

        public virtual string ProductName { get; set; } = "";
        public virtual string ApplicationName { get; set; } = "";
        /// <summary>Where Load reads from: a CurrentUserConfigReader reads the user's file, anything else the machine's.</summary>
        public object Reader { get; set; }
        /// <summary>Where Save writes to: a CurrentUserConfigWriter writes the user's file, anything else the machine's.</summary>
        public object Writer { get; set; }

        internal static string FilePath(bool currentUser, string product, string application)
        {
            var root = Environment.GetEnvironmentVariable(currentUser ? "QW_USER_CONFIG_DIR" : "QW_CONFIG_DIR");
            if (string.IsNullOrEmpty(root))
                root = Path.Combine(Environment.GetFolderPath(currentUser ? Environment.SpecialFolder.ApplicationData : Environment.SpecialFolder.CommonApplicationData), "Lorvilor");
            return Path.Combine(root, product, application + ".IQW");
        }

        public void Load()
        {
            _sections.Clear();
            var path = FilePath(Reader is CurrentUserConfigReader, ProductName, ApplicationName);
            if (!File.Exists(path))
                return;
            ConfigSection section = null;
            foreach (var raw in File.ReadAllLines(path))
            {
                var line = raw.Trim();
                if (line.StartsWith("[") && line.EndsWith("]"))
                    section = AddSection(line.Substring(1, line.Length - 2).Trim());
                else if (section != null && line.Length > 0 && !line.StartsWith(";") && line.IndexOf('=') > 0)
                    section.SetProperty(line.Substring(0, line.IndexOf('=')).Trim(), line.Substring(line.IndexOf('=') + 1).Trim());
            }
        }

        public void Save()
        {
            var path = FilePath(Writer is CurrentUserConfigWriter, ProductName, ApplicationName);
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllLines(path, _sections.SelectMany(s => new[] { "[" + s.Name + "]" }.Concat(s.Select(p => p.Name + "=" + p.Value))));
        }

        public bool HasSection(string name) => GetSection(name) != null;

        public ConfigSection GetSection(string name) =>
            _sections.FirstOrDefault(s => string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase));

        /// <summary>Returns the section of that name, made when there is none.</summary>
        public ConfigSection AddSection(string name)
        {
            var section = GetSection(name);
            if (section == null)
                _sections.Add(section = new ConfigSection(name));
            return section;
        }

        public void RemoveSection(string name) => _sections.RemoveAll(s => string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase));

        public string GetProperty(string section, string name, string defaultValue) =>
            HasSection(section) ? GetSection(section).GetProperty(name, defaultValue) : defaultValue;

        public void SetProperty(string section, string name, string value) => AddSection(section).SetProperty(name, value);
    }

    public interface _ConfigSection
    {
        string GetProperty(string name, string defaultValue);
        void SetProperty(string name, string value);
    }

    public class ConfigSection : _ConfigSection, IEnumerable<ConfigProperty>
    {
        private readonly List<ConfigProperty> _properties = new();

        public ConfigSection(string name) { Name = name; }

        public string Name { get; }

        private ConfigProperty Find(string name) =>
            _properties.FirstOrDefault(p => string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase));

        public string GetProperty(string name, string defaultValue) => Find(name)?.Value ?? defaultValue;

        public void SetProperty(string name, string value)
        {
            var property = Find(name);
            if (property == null)
                AddProperty(name, value);
            else
                property.Value = value ?? "";
        }

        public void AddProperty(string name, string value) => _properties.Add(new ConfigProperty { Name = name, Value = value ?? "" });

        public IEnumerator<ConfigProperty> GetEnumerator() => _properties.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class ConfigProperty
    {
        public string Name { get; set; }
        public string Value { get; set; }
    }

    /// <summary>Makes a ConfigFile read the current user's file.</summary>
    public class CurrentUserConfigReader { }

    /// <summary>Makes a ConfigFile write the current user's file.</summary>
    public class CurrentUserConfigWriter { }

    /// <summary>
    /// The product's shared configuration, &lt;ProductName&gt;SHARED.IQW in the machine's folder: the
    /// SYSTEM section holds the shared folder, data folder, install path and shared files.
    /// </summary>
    public class SharedConfig : ConfigFile
    {
        public override string ApplicationName { get => ProductName + "SHARED"; set { } }

        private string Get(string key) => GetProperty("SYSTEM", key, "");

        public string SharedPath { get => Get("SHAREDPATH"); set => SetProperty("SYSTEM", "SHAREDPATH", value); }
        public string DefaultDataPath { get => Get("DATAPATH"); set => SetProperty("SYSTEM", "DATAPATH", value); }
        public string installPath { get => Get("INSTALLPATH"); set => SetProperty("SYSTEM", "INSTALLPATH", value); }
        public string GlobalScript { get => Get("GLOBALSCRIPT"); set => SetProperty("SYSTEM", "GLOBALSCRIPT", value); }
        public string RulesFile { get => Get("RULESFILE"); set => SetProperty("SYSTEM", "RULESFILE", value); }
        public string SecurityFile { get => Get("SECURITYFILE"); set => SetProperty("SYSTEM", "SECURITYFILE", value); }
        public string StatsFile { get => Get("STATSFILE"); set => SetProperty("SYSTEM", "STATSFILE", value); }
        public string UnitsFile { get => Get("UNITSFILE"); set => SetProperty("SYSTEM", "UNITSFILE", value); }
        public string SecurityScript { get => Get("SECURITYSCRIPT"); set => SetProperty("SYSTEM", "SECURITYSCRIPT", value); }
    }
}
