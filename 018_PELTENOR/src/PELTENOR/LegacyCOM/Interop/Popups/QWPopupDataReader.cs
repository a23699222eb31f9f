/*
 * Reads a popup's data file through a read-only QWtool60.dBase COM object, turning each row into a
 * QWPopupDataRecordWrapper. Rows are sorted ascending on column 1, the key, which sets each
 * record's level at two characters per level and its parent key; the other columns become its
 * values. Once the file is open, the COM object is closed and released even if reading throws.
 */
using System;
using System.Collections.Generic;
using System.IO;

namespace PELTENOR.LegacyCOM.Interop.Popups
{
    /// <summary>
    /// Provides methods to read the records of a QW6 .QPD data file.
    /// </summary>
    public class QWPopupDataReader
    {
        /// <summary>
        /// Retrieves popup (.QPD) records.
        /// </summary>
        /// <param name="schema">The popup schema specification.</param>
        public IList<QWPopupDataRecordWrapper> Read(QWPopupSchemaWrapper schema)
        {
            if (schema == null)
            {
                throw new ArgumentNullException(nameof(schema), "Popup schema cannot be null.");
            }

            string fileName = schema.FileName;

            if (string.IsNullOrEmpty(fileName))
            {
                throw new ArgumentException("File name cannot be null or empty.", nameof(fileName));
            }

            // The schema's path is reused with only the extension swapped, so Parts.QPT becomes
            // Parts.QPD.
            fileName = Path.ChangeExtension(fileName, ".QPD");

            if (!File.Exists(fileName))
            {
                throw new FileNotFoundException("Popup data file not found.", fileName);
            }

            var popupRecords = new List<QWPopupDataRecordWrapper>();
            var dbf = new QWtool60.dBase()
            {
                OpenMode = QWtool60.OpenModes.FileReadOnly
            };

            dbf.OpenFile(fileName);

            try
            {
                dynamic tableValues = dbf.GetTableValues();
                tableValues = dbf.SortTableValues(tableValues, 1, QWtool60.SortOrders.SortAscending);

                // The table is indexed one-based as [column, row].
                for (int i = 1; i <= dbf.RecordCount; i++)
                {
                    // The decoded key is sized for two characters per schema level.
                    var recWrapper = new QWPopupDataRecordWrapper
                    {
                        Key = dbf.DecodeKey(tableValues[1, i], schema.Levels.Count * 2),
                        ParentKey = string.Empty,
                    };
                    // For example, key "0103" has length 4, so Level is 2 and ParentKey is "01"; a
                    // level-1 key such as "01" keeps an empty ParentKey.
                    recWrapper.Level = recWrapper.Key.Length / 2;
                    if (recWrapper.Level > 1)
                    {
                        recWrapper.ParentKey = recWrapper.Key.Substring(0, (recWrapper.Level * 2) - 2);
                    }

                    // Starts at column 2, since column 1 holds the key.
                    for (int f = 2; f <= dbf.Fields.Count; f++)
                    {
                        recWrapper._values.Add(tableValues[f, i]);
                    }
                    popupRecords.Add(recWrapper);
                }
            }
            finally
            {
                dbf.CloseFile();
                LegacyCOMUtils.SafeFinalReleaseComObject(dbf, "QWPopupDataReader.DBase");
            }

            return popupRecords;
        }
    }
}
