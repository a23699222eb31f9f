// Part of the QWaccess60 stand-in: the INI text the application files are made of ([SECTION], KEY=value split at
// the first '=', keys not case-sensitive, repeated keys and sections kept in order, ';' comment lines; '#' starts keys such as #AVG).
using System.Runtime.CompilerServices;
using System.Text;

[assembly: InternalsVisibleTo("QWSelect60")]
[assembly: InternalsVisibleTo("QwRep60")]

namespace QWaccess60
{
    internal sealed class IniSection
    {
        public IniSection(string name) => Name = name;

        public string Name { get; }

        public List<KeyValuePair<string, string>> Items { get; } = new();

        public string Get(string key) => Items.FirstOrDefault(i => Same(i.Key, key)).Value;

        public IEnumerable<string> GetAll(string key) => Items.Where(i => Same(i.Key, key)).Select(i => i.Value);

        public void Set(string key, string value)
        {
            int index = Items.FindIndex(i => Same(i.Key, key));
            var item = new KeyValuePair<string, string>(key, value ?? "");
            if (index < 0)
                Items.Add(item);
            else
                Items[index] = item;
        }

        public static bool Same(string a, string b) => string.Equals(a, b, StringComparison.OrdinalIgnoreCase);
    }

    internal static class Ini
    {
        public static List<IniSection> Read(string path)
        {
            var sections = new List<IniSection>();
            foreach (var raw in File.ReadAllLines(path, Encoding.Default))
            {
                var line = raw.Trim();
                if (line.Length == 0 || line.StartsWith(";"))
                    continue;
                if (line.StartsWith("[") && line.EndsWith("]"))
                    sections.Add(new IniSection(line.Substring(1, line.Length - 2).Trim()));
                else if (line.IndexOf('=') > 0 && sections.Count > 0)
                    sections[sections.Count - 1].Items.Add(new KeyValuePair<string, string>(line.Substring(0, line.IndexOf('=')).Trim(), line.Substring(line.IndexOf('=') + 1).Trim()));
            }
            return sections;
        }

        public static void Write(string path, IEnumerable<IniSection> sections)
        {
            var text = new StringBuilder();
            foreach (var section in sections)
            {
                text.AppendLine($"[{section.Name}]");
                foreach (var item in section.Items)
                    text.AppendLine($"{item.Key}={item.Value}");
                text.AppendLine();
            }
            File.WriteAllText(path, text.ToString(), Encoding.Default);
        }

        public static IniSection Find(this IEnumerable<IniSection> sections, string name) => sections.FirstOrDefault(s => IniSection.Same(s.Name, name));
    }
}
