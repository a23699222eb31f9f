using System;
using System.Collections.Generic;
using System.Globalization;

namespace PELTENOR.LegacyCOM.Interop.QWAccess60
{
    /// <summary>
    /// Represents a parsed INI-like file section.
    /// Supports repeated keys by storing multiple values per key.
    /// </summary>
    public sealed class QWFileSection
    {
        /// <summary>
        /// Keys compare case-insensitively; each list keeps its values in the order they were
        /// added.
        /// </summary>
        private readonly Dictionary<string, List<string>> _values;

        /// <summary>
        /// Initializes a new instance of <see cref="QWFileSection"/>.
        /// </summary>
        /// <param name="name">Section name inside file [SECTION_NAME].</param>
        public QWFileSection(string name)
        {
            Name = name ?? throw new ArgumentNullException(nameof(name));
            _values = new Dictionary<string, List<string>>(StringComparer.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Gets available read-only values grouped by key.
        /// </summary>
        public IReadOnlyDictionary<string, List<string>> Values => _values;

        /// <summary>
        /// Gets the section name.
        /// </summary>
        public string Name { get; private set; }

        /// <summary>
        /// Adds a key->value entry into the section.
        /// Repeated keys are accumulated in declaration order.
        /// </summary>
        /// <param name="key">Key name.</param>
        /// <param name="value">Value text.</param>
        internal void AddValue(string key, string value)
        {
            // The list is created on first use, so a stored key always has at least one value.
            if (!_values.TryGetValue(key, out var list))
            {
                list = new List<string>();
                _values[key] = list;
            }

            list.Add(value);
        }

        /// <summary>
        /// Returns the first string value for a key, ignoring case.
        /// </summary>
        /// <param name="key">Key name.</param>
        /// <returns>First value when found; otherwise null.</returns>
        public string GetStringOrNull(string key)
        {
            if (key == null) throw new ArgumentNullException(nameof(key));

            if (_values.TryGetValue(key, out var list) && list.Count > 0)
            {
                return list[0];
            }

            return null;
        }

        /// <summary>
        /// Returns all values for a key, ignoring case.
        /// </summary>
        /// <param name="key">Key name.</param>
        /// <returns>Read-only list of values (same order as file).</returns>
        public IReadOnlyList<string> GetAllValues(string key)
        {
            if (key == null) throw new ArgumentNullException(nameof(key));

            if (_values.TryGetValue(key, out var list))
            {
                return list.AsReadOnly();
            }

            return Array.Empty<string>();
        }

        /// <summary>
        /// Attempts to parse the first value as an integer.
        /// </summary>
        /// <param name="key">Key name.</param>
        /// <returns>Integer value or null if missing/invalid.</returns>
        public int? GetIntOrNull(string key)
        {
            var text = GetStringOrNull(key);
            if (string.IsNullOrWhiteSpace(text))
                return null;

            if (int.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, out var value))
            {
                return value;
            }

            return null;
        }

        /// <summary>
        /// Attempts to parse the first value as a boolean.
        /// Supports common representations: 0/1, True/False (case-insensitive).
        /// </summary>
        /// <param name="key">Key name.</param>
        /// <returns>Boolean value or null if missing/invalid.</returns>
        public bool? GetBoolOrNull(string key)
        {
            var text = GetStringOrNull(key);
            if (string.IsNullOrWhiteSpace(text))
                return null;

            if (bool.TryParse(text, out var parsedBool))
            {
                return parsedBool;
            }

            // bool.TryParse already handles "true"/"false" in any case and ignores surrounding
            // whitespace; the numeric forms are checked only after it fails.
            if (string.Equals(text, "0", StringComparison.OrdinalIgnoreCase))
                return false;

            if (string.Equals(text, "1", StringComparison.OrdinalIgnoreCase))
                return true;

            return null;
        }

        /// <summary>
        /// Attempts to parse the first value as a DateTime.
        /// Uses invariant culture and the provided format.
        /// </summary>
        /// <param name="key">Key name.</param>
        /// <param name="format">Date format.</param>
        /// <returns>DateTime value or null if missing/invalid.</returns>
        public DateTime? GetDateTimeOrNull(string key, string format)
        {
            var text = GetStringOrNull(key);
            if (string.IsNullOrWhiteSpace(text))
                return null;

            // A null format makes TryParseExact throw rather than return false.
            if (DateTime.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, out var dt))
            {
                return dt;
            }

            return null;
        }
    }
}
