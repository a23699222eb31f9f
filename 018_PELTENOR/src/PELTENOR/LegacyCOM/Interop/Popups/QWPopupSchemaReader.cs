/*
 * Parses a popup's text schema file, forcing the .QPT extension, in a fixed line order: a quoted
 * title, a level count followed by that many level lines, then a field count followed by that many
 * field lines. Level and field lines are split on commas, and levels and field positions are
 * numbered from 1. The returned schema keeps the .QPT path as its FileName, which
 * QWPopupDataReader later switches to .QPD.
 */
using System;
using System.Text;
using System.IO;

namespace PELTENOR.LegacyCOM.Interop.Popups
{
    /// <summary>
    /// Provides methods to read the schema of a QW6 .QPT popup file.
    /// </summary>
    public class QWPopupSchemaReader
    {
        /// <summary>
        /// Opens a QW6 popup schema file.
        /// </summary>
        /// <param name="fileName">File to open.</param>
        public QWPopupSchemaWrapper Read(string fileName)
        {
            if (string.IsNullOrEmpty(fileName))
            {
                throw new ArgumentException("File name cannot be null or empty.", nameof(fileName));
            }

            fileName = Path.ChangeExtension(fileName, ".QPT");
            if (!File.Exists(fileName))
            {
                throw new FileNotFoundException("Popup schema file not found.", fileName);
            }

            var popup = new QWPopupSchemaWrapper(fileName)
            {
                PopupID = 1,
            };
            // Other readers may keep the file open while it is parsed, and text is decoded with
            // the platform's default encoding.
            using (var fs = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read))
            using (var sr = new StreamReader(fs, Encoding.Default))
            {
                // "[7]       *   [6] [8]"
                // 9 ,1, "*",       "LINE"
                // 9 ,2, "*",       "POS"
                // 10,1, "*",       "NBR"
                // 10,2, "*",       "DESCRIPTION"
                string aLine = sr.ReadLine();

                // A blank title line leaves Title null.
                if (!string.IsNullOrEmpty(aLine))
                {
                    popup.Title = aLine.Trim('"');
                }

                // Read Popup level values
                aLine = sr.ReadLine();

                // A missing or non-numeric count line throws FormatException, and a count of zero
                // or less reads no lines.
                if (!int.TryParse(aLine, out int levelCount))
                {
                    throw new FormatException("Invalid popup schema format: expected an integer for field count.");
                }

                for (int i = 0; i < levelCount; i++)
                {
                    aLine = sr.ReadLine();
                    // If the file ends early, aLine is null and Split throws; a line without a
                    // comma fails at index 1.
                    string[] fieldSchemaDescriptor = aLine.Split(',');

                    // Only the second comma-separated value is kept, with quotes trimmed from its
                    // ends only, so surrounding spaces stay.
                    popup._levels.Add(new QWPopupLevelSchemaWrapper()
                    {
                        Level = i + 1,
                        Value = fieldSchemaDescriptor[1].Trim('"'),
                    });
                }

                // Read the field schema
                aLine = sr.ReadLine();

                if (!int.TryParse(aLine, out int fieldCount))
                {
                    throw new FormatException("Invalid popup schema format: expected an integer for field count.");
                }

                for (int i = 0; i < fieldCount; i++)
                {
                    aLine = sr.ReadLine();
                    // Field lines need at least three values, and the second must parse as an
                    // integer or int.Parse throws FormatException.
                    string[] fieldSchemaDescriptor = aLine.Split(',');

                    //  9 ,1, "*",          [LINE]
                    //  9 ,2, "*",         [POS]
                    // 10 ,1, "*",      [NBR]
                    // 10 ,2, "*",       [DESCRIPTION]
                    popup._fields.Add(new QWPopupFieldSchemaWrapper()
                    {
                        Position = i + 1,
                        Length = int.Parse(fieldSchemaDescriptor[1]), //9
                        DisplayName = fieldSchemaDescriptor[2].Trim('"'),
                    });
                }
            }

            return popup;
        }
    }
}
