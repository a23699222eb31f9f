/*
 * Writes rows to the single worksheet of a new Syncfusion workbook: headers go in row 1, then one
 * sheet row per row object, with each cell read by reflection from the property its column names.
 * GetRowValue resolves properties through a cache that lasts for one Export call. DateTime values
 * become date cells and every other value is written as text. Columns are autofitted and the
 * workbook is saved before the engine is disposed.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using Syncfusion.XlsIO;

namespace PELTENOR.Shared.Export
{
    public static class ExcelExporter
    {
        public static void Export(string exportPath, IReadOnlyList<object> rows, IReadOnlyList<ExportColumnDefinition> columns)
        {
            if (string.IsNullOrWhiteSpace(exportPath))
                throw new ArgumentException("Export path is required.", nameof(exportPath));

            if (rows == null)
                throw new ArgumentNullException(nameof(rows));

            if (columns == null)
                throw new ArgumentNullException(nameof(columns));

            // Same per-type property cache as the CSV export, scoped to this call, so each row
            // type is reflected once.
            var propertyCache = new Dictionary<Type, IDictionary<string, PropertyInfo>>();

            using (var excelEngine = new ExcelEngine())
            {
                var application = excelEngine.Excel;
                application.DefaultVersion = ExcelVersion.Excel2016;
                // Create(1) makes a workbook with one sheet, so Worksheets[0] exists.
                var workbook = application.Workbooks.Create(1);
                var sheet = workbook.Worksheets[0];

                // Range indexes are 1-based: list column i goes to sheet column i+1, and the
                // headers fill row 1.
                for (var columnIndex = 0; columnIndex < columns.Count; columnIndex++)
                    sheet.Range[1, columnIndex + 1].Text = columns[columnIndex].Header;

                for (var rowIndex = 0; rowIndex < rows.Count; rowIndex++)
                {
                    for (var columnIndex = 0; columnIndex < columns.Count; columnIndex++)
                    {
                        var value = GetRowValue(rows[rowIndex], columns[columnIndex].PropertyName, propertyCache);
                        // Data row i lands on sheet row i+2, below the header; for example, the
                        // first row object fills row 2 and the tenth fills row 11.
                        var cell = sheet.Range[rowIndex + 2, columnIndex + 1];

                        if (value == null)
                        {
                            cell.Text = string.Empty;
                        }
                        else if (value is DateTime dateTime)
                        {
                            // Stored as a date value with a fixed display format, so the sheet can
                            // sort and calculate with it; numbers and all other types fall to the
                            // text branch below.
                            cell.DateTime = dateTime;
                            cell.NumberFormat = "yyyy-mm-dd hh:mm:ss";
                        }
                        else
                        {
                            cell.Text = Convert.ToString(value, CultureInfo.CurrentCulture) ?? string.Empty;
                        }
                    }
                }

                // Runs only after every cell is filled, so each width fits the longest content in
                // its column, the header included.
                sheet.UsedRange.AutofitColumns();
                workbook.SaveAs(exportPath);
            }
        }

        private static object GetRowValue(object row, string propertyName, IDictionary<Type, IDictionary<string, PropertyInfo>> propertyCache)
        {
            if (row == null)
                return null;

            var rowType = row.GetType();
            if (!propertyCache.TryGetValue(rowType, out var rowProperties))
            {
                rowProperties = rowType
                    .GetProperties(BindingFlags.Public | BindingFlags.Instance)
                    .ToDictionary(property => property.Name, property => property, StringComparer.OrdinalIgnoreCase);

                propertyCache[rowType] = rowProperties;
            }

            // An unknown property name gives null, which the loop above writes as an empty cell.
            if (!rowProperties.TryGetValue(propertyName, out var property))
                return null;

            return property.GetValue(row);
        }
    }
}
