using System;
using System.Collections.Generic;
using System.IO;

namespace PELTENOR.LegacyCOM.Interop.QWAccess60
{
    /// <summary>
    /// Parser for Supervisor INI-like model files.
    /// Supports sections and repeated keys.
    /// </summary>
    public static class QWFileParser
    {
        /// <summary>
        /// Parses a model file and returns a section dictionary.
        /// </summary>
        /// <param name="path">Path to the model file.</param>
        /// <param name="loadFields">Whether to load FIELD sections; false stops parsing when the first FIELD section is encountered.</param>
        /// <returns>
        /// Dictionary keyed by section name.
        /// Repeated FIELD sections are stored with numbered keys such as FIELD_1, FIELD_2, etc.
        /// </returns>
        public static Dictionary<string, QWFileSection> Parse(string path, bool loadFields)
        {
            // Section names compare case-insensitively, so "[Views]" and "[VIEWS]" end up in the
            // same section.
            var result = new Dictionary<string, QWFileSection>(StringComparer.OrdinalIgnoreCase);
            QWFileSection current = null;

            // Only incremented when loadFields is true; the nth FIELD section in the file becomes
            // FIELD_n, e.g. the third one is FIELD_3.
            int fieldIndex = 1; // Start at 1 for FIELD_1, FIELD_2, etc.

            // Any I/O or parse failure discards everything read so far, so callers can't tell a
            // broken file from an empty one.
            try
            {
                // Lines are streamed lazily, so an exception can surface mid-loop and is caught by
                // the handler below.
                foreach (var rawLine in File.ReadLines(path))
                {
                    var line = rawLine.Trim();

                    if (line.Length == 0)
                        continue;

                    // Only whole-line comments are recognised; a ';' after a value stays part of
                    // that value.
                    if (line.StartsWith(";", StringComparison.Ordinal) ||
                        line.StartsWith("#", StringComparison.Ordinal))
                        continue;

                    // A line like "[ABC" with no closing bracket is not a header and is treated as
                    // a key line instead.
                    if (line.StartsWith("[", StringComparison.Ordinal) &&
                        line.EndsWith("]", StringComparison.Ordinal))
                    {
                        var sectionName = line.Substring(1, line.Length - 2).Trim();

                        // If this is a FIELD section, give it a unique name
                        if (sectionName.Equals("FIELD", StringComparison.OrdinalIgnoreCase))
                        {
                            // The break also drops every section after the first FIELD, not only
                            // the FIELD sections.
                            if (!loadFields)
                                break; // Stop parsing as soon as we hit the first FIELD section

                            sectionName = "FIELD_" + fieldIndex++;
                        }

                        // A non-FIELD section that appears twice is merged: its keys append to the
                        // existing section rather than replacing it.
                        if (!result.TryGetValue(sectionName, out var section))
                        {
                            section = new QWFileSection(sectionName);
                            result[sectionName] = section;
                        }

                        current = section;
                        continue;
                    }

                    // Key lines before the first section header have no section to go into and are
                    // ignored.
                    if (current == null)
                        continue;

                    // Splits on the first '=', so "A=B=C" gives key "A" and value "B=C".
                    int equalIndex = line.IndexOf('=');
                    if (equalIndex < 0)
                        continue;

                    string key = line.Substring(0, equalIndex).Trim();
                    string value = line.Substring(equalIndex + 1).Trim();

                    if (key.Length == 0)
                        continue;

                    // Repeated keys accumulate in file order instead of overwriting.
                    current.AddValue(key, value);
                }
            }
            catch
            {
                // Fail gracefully: return empty dictionary rather than throwing.
                return new Dictionary<string, QWFileSection>(StringComparer.OrdinalIgnoreCase);
            }

            return result;
        }

        /// <summary>
        /// Attempts to get a section by name.
        /// </summary>
        /// <param name="sections">Parsed sections list.</param>
        /// <param name="name">Section name.</param>
        /// <param name="section">Output section if found.</param>
        /// <returns>True when section is found.</returns>
        public static bool TryGetSection(this IReadOnlyDictionary<string, QWFileSection> sections, string name, out QWFileSection section)
        {
            // Throws on null arguments, unlike the other lookups, which return null or empty for a
            // missing section.
            if (name == null) throw new ArgumentNullException(nameof(name));
            if (sections == null) throw new ArgumentNullException(nameof(sections));
            return sections.TryGetValue(name, out section);
        }

        /// <summary>
        /// Returns the first value for a key within a section, or null.
        /// </summary>
        /// <param name="sections">Parsed sections list.</param>
        /// <param name="sectionName">Section name.</param>
        /// <param name="key">Key name.</param>
        /// <returns>First value or null.</returns>
        public static string GetString(this IReadOnlyDictionary<string, QWFileSection> sections, string sectionName, string key)
        {
            if (TryGetSection(sections, sectionName, out var section))
            {
                return section.GetStringOrNull(key);
            }

            return null;
        }

        /// <summary>
        /// Returns the first value for a key as an int, or null if missing/invalid.
        /// </summary>
        /// <param name="sections">Parsed sections list.</param>
        /// <param name="sectionName">Section name.</param>
        /// <param name="key">Key name.</param>
        /// <returns>Integer value or null.</returns>
        public static int? GetInt(this IReadOnlyDictionary<string, QWFileSection> sections, string sectionName, string key)
        {
            if (TryGetSection(sections, sectionName, out var section))
            {
                return section.GetIntOrNull(key);
            }

            return null;
        }

        /// <summary>
        /// Returns the first value for a key as a bool, or null if missing/invalid.
        /// </summary>
        /// <param name="sections">Parsed sections list.</param>
        /// <param name="sectionName">Section name.</param>
        /// <param name="key">Key name.</param>
        /// <returns>Boolean value or null.</returns>
        public static bool? GetBool(this IReadOnlyDictionary<string, QWFileSection> sections, string sectionName, string key)
        {
            if (TryGetSection(sections, sectionName, out var section))
            {
                return section.GetBoolOrNull(key);
            }

            return null;
        }

        /// <summary>
        /// Returns the first value for a key as a DateTime, or null if missing/invalid.
        /// </summary>
        /// <param name="sections">Parsed sections list.</param>
        /// <param name="sectionName">Section name.</param>
        /// <param name="key">Key name.</param>
        /// <param name="format">Date format.</param>
        /// <returns>DateTime value or null.</returns>
        public static DateTime? GetDateTime(this IReadOnlyDictionary<string, QWFileSection> sections, string sectionName, string key, string format)
        {
            if (TryGetSection(sections, sectionName, out var section))
            {
                return section.GetDateTimeOrNull(key, format);
            }

            return null;
        }

        /// <summary>
        /// Returns all values for a key within a section.
        /// </summary>
        /// <param name="sections">Parsed sections list.</param>
        /// <param name="sectionName">Section name.</param>
        /// <param name="key">Key name.</param>
        /// <returns>Read-only list of all values.</returns>
        public static IReadOnlyList<string> GetAllValues(this IReadOnlyDictionary<string, QWFileSection> sections, string sectionName, string key)
        {
            if (TryGetSection(sections, sectionName, out var section))
            {
                return section.GetAllValues(key);
            }

            return Array.Empty<string>();
        }

        /// <summary>
        /// Gets the FIELD section for a 1-based field position.
        /// </summary>
        /// <param name="sections">Parsed sections list.</param>
        /// <param name="fieldPosition">1-based field position.</param>
        /// <returns>QWFileSection instance or null when not found.</returns>
        public static QWFileSection GetFieldInfo(this IReadOnlyDictionary<string, QWFileSection> sections, int fieldPosition)
        {
            // Relies on the FIELD_n naming from Parse, so position 1 maps to the first FIELD
            // section in the file.
            if (!TryGetSection(sections, $"FIELD_{fieldPosition}", out var fieldSection))
            {
                return null;
            }

            return fieldSection;
        }

        /// <summary>
        /// Returns all FIELD sections contained in the parsed model.
        /// </summary>
        /// <param name="sections">Parsed sections list.</param>
        /// <returns>Read-only list of FIELD sections.</returns>
        public static IReadOnlyList<QWFileSection> GetFields(this IReadOnlyDictionary<string, QWFileSection> sections)
        {
            // Order follows dictionary enumeration. Without removals that matches insertion order,
            // but Dictionary does not guarantee it.
            var fields = new List<QWFileSection>();

            foreach (var kvp in sections)
            {
                if (kvp.Key.StartsWith("FIELD_", StringComparison.OrdinalIgnoreCase))
                {
                    fields.Add(kvp.Value);
                }
            }

            return fields;
        }

        /// <summary>
        /// Builds a mapping for all field positions to rule codes for the active rule set.
        /// </summary>
        /// <param name="sections">Parsed sections list.</param>
        /// <returns>Dictionary of field position -> list of rule codes.</returns>
        public static IReadOnlyDictionary<int, IReadOnlyList<string>> GetRulesForAllFields(this IReadOnlyDictionary<string, QWFileSection> sections)
        {
            // The RULES section's RULE values in file order; the letters of each field's RULES
            // mask index into this list.
            var activeRules = GetAllValues(sections, "RULES", "RULE");
            var result = new Dictionary<int, IReadOnlyList<string>>();

            var fields = GetFields(sections);

            // Fields are stored in FIELD_1, FIELD_2...
            // Each FIELD can specify RAWFIELD; if missing, the expectation is that the field order is correct.
            for (var i = 0; i < fields.Count; i++)
            {
                // By default the position is the 1-based index in the enumerated list. RAWFIELD
                // overrides it, and if two fields claim the same position the later one wins.
                int fieldPosition = i + 1;

                var field = fields[i];
                var rawPosInField = field.GetIntOrNull("RAWFIELD");
                if (rawPosInField.HasValue)
                {
                    fieldPosition = rawPosInField.Value;
                }

                var matched = MapFieldRules(field, activeRules);
                result[fieldPosition] = matched;
            }

            return result;
        }

        /// <summary>
        /// Maps a FIELD's RULES mask against the active RULES list.
        /// </summary>
        /// <param name="field">FIELD section.</param>
        /// <param name="activeRules">Active RULE codes list.</param>
        /// <returns>List of matched rule codes.</returns>
        private static IReadOnlyList<string> MapFieldRules(this QWFileSection field, IReadOnlyList<string> activeRules)
        {
            if (field == null)
                return Array.Empty<string>();

            // Guards against sections that didn't come from Parse's FIELD_n naming.
            if (!field.Name.StartsWith("FIELD_", StringComparison.OrdinalIgnoreCase))
                return Array.Empty<string>();

            var mask = field.GetStringOrNull("RULES");
            if (string.IsNullOrWhiteSpace(mask))
                return Array.Empty<string>();

            var result = new List<string>();

            // Each character A..Z corresponds to slot 0..25 in activeRules list.
            foreach (var ch in mask)
            {
                // Only uppercase ASCII letters count, so lowercase letters and digits in the mask
                // are skipped silently.
                if (ch < 'A' || ch > 'Z')
                    continue;

                // For example, with RULE=AMP, RULE=TENS and RULE=MV, the mask "CA" gives [MV,
                // AMP]; a 'D' is dropped because there is no fourth rule.
                int index = ch - 'A';
                if (index >= activeRules.Count)
                    continue;

                // Duplicate letters add the same code twice.
                result.Add(activeRules[index]);
            }

            return result;
        }
    }
}
