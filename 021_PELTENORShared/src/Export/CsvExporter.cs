/*
 * Writes rows to a CSV file: a header record from each column's Header, then one record per row,
 * with each field read by reflection from the property that the column names. Export checks its
 * inputs and opens the file. For every field it calls GetRowValue, then passes the value through
 * SanitizeCsvValue. GetRowValue fills a property cache that lasts for one Export call only.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using CsvHelper;
using CsvHelper.Configuration;

namespace PELTENOR.Shared.Export
{
    public static class CsvExporter
    {
        public static void Export(string exportPath, IReadOnlyList<object> rows, IReadOnlyList<ExportColumnDefinition> columns)
        {
            if (string.IsNullOrWhiteSpace(exportPath))
                throw new ArgumentException("Export path is required.", nameof(exportPath));

            if (rows == null)
                throw new ArgumentNullException(nameof(rows));

            if (columns == null)
                throw new ArgumentNullException(nameof(columns));

            // Maps each row type to its public properties, so reflection runs once per distinct
            // type in an export rather than once per field.
            var propertyCache = new Dictionary<Type, IDictionary<string, PropertyInfo>>();
            // Invariant culture governs CsvHelper's own formatting and quoting; the header record
            // is written field by field below.
            var configuration = new CsvConfiguration(CultureInfo.InvariantCulture)
            {
                HasHeaderRecord = true
            };

            // Creates or overwrites the file; with leaveOpen false the CsvWriter also disposes the
            // StreamWriter, flushing every record when the block ends.
            using (var streamWriter = new StreamWriter(exportPath))
            using (var writer = new CsvWriter(streamWriter, configuration, leaveOpen: false))
            {
                foreach (var column in columns)
                    writer.WriteField(column.Header);
                writer.NextRecord();

                foreach (var row in rows)
                {
                    foreach (var column in columns)
                    {
                        // A null row or an unknown property name yields null, which becomes an
                        // empty field.
                        var value = GetRowValue(row, column.PropertyName, propertyCache);
                        writer.WriteField(SanitizeCsvValue(value));
                    }

                    writer.NextRecord();
                }
            }
        }

        private static object GetRowValue(object row, string propertyName, IDictionary<Type, IDictionary<string, PropertyInfo>> propertyCache)
        {
            if (row == null)
                return null;

            var rowType = row.GetType();
            if (!propertyCache.TryGetValue(rowType, out var rowProperties))
            {
                // Names are matched case-insensitively, so a column naming "orderid" finds a
                // property OrderId.
                rowProperties = rowType
                    .GetProperties(BindingFlags.Public | BindingFlags.Instance)
                    .ToDictionary(property => property.Name, property => property, StringComparer.OrdinalIgnoreCase);

                propertyCache[rowType] = rowProperties;
            }

            if (!rowProperties.TryGetValue(propertyName, out var property))
                return null;

            return property.GetValue(row);
        }

        // Prevent spreadsheet formula injection when CSV is opened in Excel/LibreOffice.
        private static string SanitizeCsvValue(object value)
        {
            var inner = Convert.ToString(value, CultureInfo.CurrentCulture) ?? string.Empty;
            if (string.IsNullOrEmpty(inner))
                return inner;

            // Example: " =SUM(A1)" starts with a blank, so the first non-blank character is '='
            // and the result is "' =SUM(A1)", which a spreadsheet shows as text; the prefix goes
            // on the untrimmed value. A null value converts to an empty string and is returned
            // unchanged.
            var firstChar = inner.TrimStart(' ', '\t', '\r', '\n').FirstOrDefault();
            if (firstChar == '=' || firstChar == '+' || firstChar == '-' || firstChar == '@')
                return "'" + inner;

            return inner;
        }
    }
}
