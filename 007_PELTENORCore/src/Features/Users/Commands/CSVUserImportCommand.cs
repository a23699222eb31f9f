/*
 * Reads a CSV file of users into CSVImportUser objects and records the header names it found. It
 * also defines the column mapping and converters shared with the export command. Execute validates
 * the options, opens the file and reads the header, then materialises every row into the command's
 * lists, which callers read afterwards through ImportedUsers and ImportedColumns. Dates and YES/NO
 * flags are parsed by the custom converters that CSVUserMappings attaches to each column. Any
 * exception, including a bad date or flag, is logged and returned as a failed result.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Security.Principal;

using CsvHelper;
using CsvHelper.Configuration;
using CsvHelper.TypeConversion;

using Dapper;

using PELTENOR.Logging;
using PELTENOR.Shared;

namespace PELTENOR.Core.Features.Users.Commands
{
    /// <summary>
    /// Imports user information from a CSV file.
    /// </summary>
    public sealed class CSVUserImportCommand
    {
        private static readonly QWLogger _timingLogger = new(typeof(CSVUserImportCommand));
        private static readonly QWLogger _logger = new(typeof(CSVUserImportCommand));

        /// <summary>
        /// Filled only by Execute, which appends and never clears. Calling Execute twice on one
        /// instance adds the second file's rows and header names after the first's.
        /// </summary>
        private readonly List<CSVImportUser> _importedUsers = new();
        private readonly List<string> _importedColumns = new();

        public sealed class Options
        {
            public string Filename { get; set; }
        }

        public IReadOnlyList<CSVImportUser> ImportedUsers => _importedUsers;
        public IReadOnlyList<string> ImportedColumns => _importedColumns;

        /// <summary>
        /// Checks run in order: null options, blank filename, then File.Exists. The first failure
        /// is logged and returned.
        /// </summary>
        private OperationResult Validate(Options options)
        {
            if(options == null)
            {
                _logger.LogError("[{name}] Options parameter is null.", nameof(CSVUserImportCommand));
                return OperationResult.InvalidParameters("Options must be provided.");
            }

            if(string.IsNullOrWhiteSpace(options.Filename))
            {
                _logger.LogError("[{name}] Filename parameter is null or whitespace.", nameof(CSVUserImportCommand));
                return OperationResult.InvalidParameters("Filename must be provided.");
            }

            if(!File.Exists(options.Filename))
            {
                _logger.LogError("[{name}] File does not exist: {filename}", nameof(CSVUserImportCommand), options.Filename);
                return OperationResult.FileDoesNotExist(options.Filename);
            }

            return OperationResult.Ok("");
        }

        public OperationResult Execute(Options options)
        {
            return new ExecutionTimer(_timingLogger, nameof(Execute)).Using(timer =>
            {
                var validationResult = Validate(options);
                if(!validationResult.Success)
                {
                    return validationResult;
                }

                try
                {
                    // Setting MissingFieldFound and HeaderValidated to null turns off CsvHelper's
                    // errors for absent columns and fields. A file with only some of the columns
                    // therefore imports, and the unmapped properties stay null.
                    var config = new CsvConfiguration(CultureInfo.InvariantCulture)
                    {
                        HasHeaderRecord = true,
                        MissingFieldFound = null,
                        HeaderValidated = null,
                    };

                    using var reader = new StreamReader(options.Filename);
                    // With leaveOpen false, the CsvReader takes ownership of the StreamReader and
                    // disposes it in turn.
                    using var csv = new CsvReader(reader, config, leaveOpen: false);
                    csv.Context.RegisterClassMap<CSVUserMappings>();
                    csv.Context.TypeConverterCache.AddConverter<bool>(new CSVImportYesNoBooleanConverter());
                    
                    // read the header early so we can get what columns we imported
                    csv.Read();
                    // The first Read loads the top row and ReadHeader takes it as the header, so
                    // GetRecords then starts at the second row.
                    csv.ReadHeader();
                    // HeaderRecord holds the names exactly as written in the file, including
                    // columns that match no property. They are added before any row is read, so
                    // they remain in ImportedColumns even when a later row fails.
                    _importedColumns.AddRange(csv.Context.Reader.HeaderRecord);

                    // GetRecords is lazy. AddRange enumerates it here, while the reader is still
                    // open inside the using scope.
                    var importedUsers = csv.GetRecords<CSVImportUser>();
                    _importedUsers.AddRange(importedUsers);
                    return OperationResult.Ok("");
                }
                catch (Exception ex)
                {
                    _logger.LogError("[{name}] Unexpected error while importing users from CSV file '{filename}': {message}",
                        nameof(CSVUserImportCommand),
                        options.Filename,
                        ex.Message
                        );

                    return OperationResult.Fail("Failed to import users from CSV file '" + options.Filename + "'. Unexpected error: " + ex.Message);
                }
            });
        }
    }

    /// <summary>
    /// Binds CSVImportUser properties to CSV columns for both reading and writing.
    /// </summary>
    public sealed class CSVUserMappings : ClassMap<CSVImportUser>
    {
        public CSVUserMappings()
        {
            // AutoMap creates one member map per public property and uses the property name as the
            // column header.
            AutoMap(CultureInfo.InvariantCulture);

            // Map the DateTime? field with the custom converter
            Map(m => m.PasswordExpiryDate, useExistingMap: true).TypeConverter<CSVImportUserDateTimeConverter>();

            // AutoMap has already fixed each member's converter, so the commands' AddConverter<bool> never reaches
            // these bool? columns: the YES/NO converter is set on them here.
            foreach (var map in MemberMaps.Where(m => m.Data.Type == typeof(bool?))) map.TypeConverter<CSVImportYesNoBooleanConverter>();
        }
    }

    public sealed class CSVImportUserDateTimeConverter : DefaultTypeConverter
    {
        /// <summary>
        /// The write format is also the first read format, so exported dates read back through the
        /// exact-format path.
        /// </summary>
        private const string WriteFormat = "yyyy-MM-dd HH:mm:ss";

        private static readonly string[] ReadFormats =
        {
            "yyyy-MM-dd HH:mm:ss",
            "yyyy-MM-ddTHH:mm:ss",
            "yyyy-MM-dd HH:mm",
            "yyyy-MM-ddTHH:mm",
            "yyyy-MM-dd",
            "O"
        };

        /// <summary>
        /// Blank text returns null, which leaves PasswordExpiryDate empty. Otherwise the exact
        /// formats (no surrounding whitespace allowed) are tried first, then the machine's culture,
        /// then the invariant culture. Because the current culture comes before invariant, an
        /// ambiguous day/month order follows local settings.
        /// </summary>
        public override object? ConvertFromString(string? text, IReaderRow row, MemberMapData? memberMapData)
        {
            if (string.IsNullOrWhiteSpace(text))
                return null;

            // Try explicit formats first
            if (DateTime.TryParseExact(text, ReadFormats, CultureInfo.InvariantCulture, DateTimeStyles.None, out var result))
                return result;

            // Try current culture parse (handles Excel regional settings)
            if (DateTime.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, out result))
                return result;

            // Try invariant parse as final fallback
            if (DateTime.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.None, out result))
                return result;

            // This exception leaves GetRecords, so one unparseable date fails the whole import
            // through Execute's catch.
            throw new FormatException($"Invalid datetime: {text}");
        }

        /// <summary>
        /// Null becomes an empty cell. DateTime values are written to the second, with no fraction,
        /// offset or kind, and anything else goes to the base converter.
        /// </summary>
        public override string? ConvertToString(object? value, IWriterRow row, MemberMapData? memberMapData)
        {
            if (value == null) return string.Empty;
            if (value is DateTime dt)
                return dt.ToString(WriteFormat, CultureInfo.InvariantCulture);
            return base.ConvertToString(value, row, memberMapData);
        }
    }

    public sealed class CSVImportYesNoBooleanConverter : BooleanConverter
    {
        /// <summary>
        /// Blank cells become null, and YES and NO match in any letter case. Any other text is
        /// passed to the base BooleanConverter.
        /// </summary>
        public override object? ConvertFromString(string? text, IReaderRow row, MemberMapData? memberMapData)
        {
            if(string.IsNullOrWhiteSpace(text))
            {
                return null;
            }

            if(string.Equals(text, "YES", StringComparison.OrdinalIgnoreCase))
            {
                return true;
            }

            if(string.Equals(text, "NO", StringComparison.OrdinalIgnoreCase))
            {
                return false;
            }

            return base.ConvertFromString(text, row, memberMapData);
        }

        public override string? ConvertToString(object? value, IWriterRow row, MemberMapData? memberMapData)
        {
            // Only actual bool values become YES or NO; null and other values are formatted by the
            // base converter.
            if(value is bool boolValue)
            {
                return boolValue ? "YES" : "NO";
            }

            return base.ConvertToString(value, row, memberMapData);
        }
    }

    /// <summary>
    /// Row shape for both import and export. Every flag and the date are nullable, so an empty cell
    /// or a missing column stays null, distinct from an explicit NO.
    /// </summary>
    public sealed class CSVImportUser
    {
        public string? UserName { get; set; }
        public string? Domain { get; set; }
        public string? FullName { get; set; }
        public bool? IsLocked { get; set; }
        public bool? IsDisabled { get; set; }
        public bool? IsAdmin { get; set; }
        public bool? IsAppManager { get; set; }
        public bool? IsSecurityAdmin { get; set; }
        public bool? IsSpecManager { get; set; }
        public bool? IsConfigurationManager { get; set; }
        public bool? IsToolsAndUtilitiesManager { get; set; }
        public bool? AllowRead { get; set; }
        public bool? AllowAdd { get; set; }
        public bool? AllowEdit { get; set; }
        public bool? AllowInsert { get; set; }
        public bool? AllowCopy { get; set; }
        public bool? AllowDelete { get; set; }
        public bool? AllowViews { get; set; }
        public bool? AllowPreviousValue { get; set; }
        public bool? AllowOverrideProtectedFields { get; set; }
        public bool? AllowAcknowledgeAlarm { get; set; }
        public bool? AuthRead { get; set; }
        public bool? AuthAdd { get; set; }
        public bool? AuthEdit { get; set; }
        public bool? AuthInsert { get; set; }
        public bool? AuthCopy { get; set; }
        public bool? AuthDelete { get; set; }
        public bool? AuthViews { get; set; }
        public bool? AuthAcknowledgeAlarm { get; set; }
        public string? DIRFile { get; set; }
        public DateTime? PasswordExpiryDate { get; set; }
        public string? Password { get; set; } // For new/updated User only - never written to the session log!!
    }
}
