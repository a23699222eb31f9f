/*
 * Writes a list of CSVImportUser records to a CSV file with a header row. It uses the same class
 * map and YES/NO converter as the import command, so an exported file can be read back by it.
 * Validate runs first inside the timed Execute, and any exception during writing is logged and
 * turned into a failed result.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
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
    /// Exports user information to a CSV file.
    /// </summary>
    public sealed class CSVUserExportCommand
    {
        private static readonly QWLogger _timingLogger = new(typeof(CSVUserExportCommand));
        private static readonly QWLogger _logger = new(typeof(CSVUserExportCommand));

        /// <summary>
        /// Input for Execute: the target path and the rows to write, in the order they will appear
        /// in the file.
        /// </summary>
        public sealed class Options
        {
            public string Filename { get; set; }
            public IReadOnlyList<CSVImportUser> Users { get; set; }
        }

        /// <summary>
        /// Returns the first failing check. Null options or a blank filename give
        /// InvalidParameters, while a null or empty user list gives NothingToDo, so callers can
        /// tell bad input from an empty export.
        /// </summary>
        private OperationResult Validate(Options options)
        {
            if(options == null)
            {
                _logger.LogError("[{name}] Options parameter is null.", nameof(CSVUserExportCommand));
                return OperationResult.InvalidParameters("Options must be provided.");
            }

            if(string.IsNullOrWhiteSpace(options.Filename))
            {
                _logger.LogError("[{name}] Filename parameter is null or whitespace.", nameof(CSVUserExportCommand));
                return OperationResult.InvalidParameters("Filename must be provided.");
            }

            if(options.Users == null || options.Users.Count == 0)
            {
                _logger.LogError("[{name}] No users provided for export.", nameof(CSVUserExportCommand));
                return OperationResult.NothingToDo("No users provided for export.");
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
                    var config = new CsvConfiguration(CultureInfo.InvariantCulture)
                    {
                        HasHeaderRecord = true,
                    };

                    // StreamWriter creates the file or truncates an existing one, so an exception
                    // during WriteRecords leaves a partly written file behind.
                    using var writer = new StreamWriter(options.Filename);
                    using var csv = new CsvWriter(writer, config, leaveOpen: false);
                    // Registering CSVUserMappings sets the header names and the per-column
                    // converters for the date and YES/NO columns.
                    csv.Context.RegisterClassMap<CSVUserMappings>();
                    csv.Context.TypeConverterCache.AddConverter<bool>(new CSVImportYesNoBooleanConverter());
                    // Writes the header record first, then one line per user.
                    csv.WriteRecords(options.Users);

                    return OperationResult.Ok("");
                }
                catch (Exception ex)
                {
                    _logger.LogError("[{name}] Unexpected error while exporting users to CSV file '{filename}': {message}", 
                        nameof(CSVUserExportCommand),
                        options.Filename,
                        ex.Message
                        );

                    // The exception message goes back to the caller as well as into the log.
                    return OperationResult.Fail("Failed to export users to CSV file '" + options.Filename + "'. Unexpected error: " + ex.Message);
                }
            });
        }
    }
}
