/*
 * Reads a CSV file with a header row into CSVImportUser records and appends them to ImportedUsers,
 * which nothing here clears, so it grows with each call. Columns are matched to properties by
 * header name, and YES/NO cells are read as booleans by the nested converter registered on each
 * reader.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using CsvHelper;
using CsvHelper.Configuration;
using CsvHelper.TypeConversion;

public class CSVUserImporter
{
    /// <summary>
    /// Rows from every call are appended here, and duplicate rows are kept.
    /// </summary>
    public List<CSVImportUser> ImportedUsers { get; } = new List<CSVImportUser>();

    public void ImportFromCsv(string filename)
    {
        if (!File.Exists(filename))
            throw new FileNotFoundException("File not found: " + filename);

        var config = new CsvConfiguration(CultureInfo.InvariantCulture)
        {
            HasHeaderRecord = true,
            MissingFieldFound = null,
            HeaderValidated = null
        };

        using (var reader = new StreamReader(filename))
        using (var csv = new CsvReader(reader, config))
        {
            // The converter is added to this reader's own cache only, so it affects this import
            // and no other CsvReader.
            csv.Context.TypeConverterCache.AddConverter<bool>(new CSVImportYesNoBooleanConverter());

            // GetRecords yields rows lazily, so AddRange must run inside the using blocks, before
            // the reader is disposed.
            var records = csv.GetRecords<CSVImportUser>();
            ImportedUsers.AddRange(records);
        }
    }

    public class CSVImportYesNoBooleanConverter : BooleanConverter
    {
        public override object ConvertFromString(string text, IReaderRow row, MemberMapData memberMapData)
        {
            // A blank or whitespace cell becomes null, which leaves the nullable flag unset.
            if (string.IsNullOrWhiteSpace(text))
                return null;

            if (string.Equals(text, "YES", StringComparison.OrdinalIgnoreCase))
                return true;
            if (string.Equals(text, "NO", StringComparison.OrdinalIgnoreCase))
                return false;

            // Any other text, such as "true", falls through to the standard boolean parsing.
            return base.ConvertFromString(text, row, memberMapData);
        }

        public override string ConvertToString(object value, IWriterRow row, MemberMapData memberMapData)
        {
            if (value is bool b)
                return b ? "YES" : "NO";

            return base.ConvertToString(value, row, memberMapData);
        }
    }
}

public class CSVImportUser
{
    public string UserID { get; set; }
    public string UserName { get; set; }
    public string Domain { get; set; }
    public string FullName { get; set; }

    /// <summary>
    /// Null here means the cell was blank, while NO gives false.
    /// </summary>
    public bool? IsAdmin { get; set; }
    public bool? IsAppManager { get; set; }
    public bool? IsSecurityAdmin { get; set; }
    public bool? IsSpecManager { get; set; }
    public bool? IsConfigurationManager { get; set; }

    public bool? AllowRead { get; set; }
    public bool? AllowAdd { get; set; }
    public bool? AllowEdit { get; set; }
    public bool? AllowInsert { get; set; }
    public bool? AllowCopy { get; set; }
    public bool? AllowDelete { get; set; }
    public bool? AllowViews { get; set; }
    public bool? AllowPreviousValue { get; set; }
    public bool? AllowSignature { get; set; }

    public bool? AuthRead { get; set; }
    public bool? AuthAdd { get; set; }
    public bool? AuthEdit { get; set; }
    public bool? AuthInsert { get; set; }
    public bool? AuthCopy { get; set; }
    public bool? AuthDelete { get; set; }
    public bool? AuthViews { get; set; }
    public bool? AuthSignature { get; set; }

    public string UserData { get; set; }
    public string Password { get; set; }
}
