/*
 * Exposes log-sheet and application-startup operations to COM callers. Each method validates or
 * defaults its string arguments, then runs the real work inside an ExecutionTimer bound to the
 * timing logger. The three DispId methods return an empty string on success and error text
 * otherwise. The option readers return a bool or int and fall back to false or 0. Log-sheet keys
 * are parsed from text into a DateTime before they reach the commands, and results flagged
 * IsNothingToDo count as success. Each public member catches exceptions and turns them into a
 * returned message or default value for the COM client.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using QW.Logging;

using PELTENOR.Core.Configuration.Options;
using PELTENOR.Shared;
using PELTENOR.Core.Features.Applications;
using PELTENOR.Core.Features.Applications.Commands;
using PELTENOR.LegacyCOM.Interop.QWAccess60;
using PELTENOR.Core.Features.Applications.Tasks;
using PELTENOR.Core.Features.Alarms.Tasks;

namespace PELTENOR.Interop.Applications
{
    /// <summary>
    /// ClassInterfaceType.None means no class interface is generated, so COM clients reach these
    /// members only through IQWApplicationClient. The DispId values fix the dispatch IDs that
    /// late-bound callers use for the first three methods, so changing them breaks existing
    /// callers.
    /// </summary>
    [ComVisible(true)]
    [Guid("D4F5A1B2-3C6E-4F7A-8B9C-0D1E2F3A4B5C")]
    [ClassInterface(ClassInterfaceType.None)]
    public class QWApplicationClient : IQWApplicationClient
    {
        /// <summary>
        /// Carries validation and failure messages. The timing logger differs only in its
        /// constructor flag and is the one handed to every ExecutionTimer below.
        /// </summary>
        private static readonly QWLogger _logger = new QWLogger(typeof(QWApplicationClient), false);
        private static readonly QWLogger _timingLogger = new QWLogger(typeof(QWApplicationClient), true);
        /// <summary>
        /// Records one change to a log-sheet entry. It returns an empty string when the command
        /// succeeds or has nothing to do, and the command's message when it fails. Missing inputs
        /// return the collected validation text, and a thrown exception returns its message.
        /// </summary>
        [DispId(1)]
        public string RecordLogSheetEntryChange(string applicationFile, string logSheetKey, string action, string userName, string computerName, string source, string changeDetailsCSV)
        {
            try
            {
                // All validation failures are collected before returning, so a caller with several
                // bad arguments sees every problem in one string, each ending with a space.
                var errorMessageBuilder = new StringBuilder();

                if (string.IsNullOrWhiteSpace(applicationFile))
                {
                    errorMessageBuilder.Append("Application file path is required. ");
                }
                if (string.IsNullOrWhiteSpace(logSheetKey))
                {
                    errorMessageBuilder.Append("Log sheet key is required. ");
                }
                if (string.IsNullOrWhiteSpace(action))
                {
                    errorMessageBuilder.Append("Action is required. ");
                }

                // The key must parse as a normalized date-time, and the command receives the
                // parsed value rather than the original text. A key that fails here is echoed in
                // quotes inside the error.
                if(!QWFileExtensions.TryParseNormalizedDateTime(logSheetKey, out var logSheetKeyDT))
                {
                    errorMessageBuilder.Append("Log sheet key is not in a valid format. '" + logSheetKey + "'. ");
                }

                if (string.IsNullOrWhiteSpace(changeDetailsCSV))
                {
                    errorMessageBuilder.Append("Change details are required. ");
                }

                if (errorMessageBuilder.Length > 0)
                {
                    _logger.LogError("[{name}] Validation error: {error}", nameof(RecordLogSheetEntryChange), errorMessageBuilder);
                    return errorMessageBuilder.ToString();
                }

                // User and computer default to the current user name and machine name when blank
                // or whitespace. Source defaults to the executable's file name only when null or
                // empty, so a whitespace-only source is passed through unchanged.
                if (string.IsNullOrWhiteSpace(userName))
                {
                    userName = Environment.UserName;
                }
                if (string.IsNullOrWhiteSpace(computerName))
                {
                    computerName = Environment.MachineName;
                }
                if (string.IsNullOrEmpty(source))
                {
                    source = Path.GetFileName(FileUtils.GetExecutingProcessFileName());
                }

                // The command runs inside the timed block, and the string produced there is what
                // the method returns.
                return new ExecutionTimer(_timingLogger, nameof(RecordLogSheetEntryChange)).Using(logger =>
                {
                    // The action text goes through MapFromQWAction, so any non-blank action is
                    // accepted and an unrecognized one is recorded as an update.
                    var result = new RecordLogSheetEntryChangeCommand(applicationFile).Execute(new RecordLogSheetEntryChangeCommand.Options()
                    {
                        ChangeDetailsCSV = changeDetailsCSV,
                        ChangeType = MapFromQWAction(action),
                        Computer = computerName,
                        LogSheetKey = logSheetKeyDT,
                        Source = source,
                        User = userName
                    });

                    // An IsNothingToDo result is not a failure: the call still returns an empty
                    // string even though Success is false.
                    if (!result.Success && !result.IsNothingToDo)
                    {
                        _logger.LogError("[{name}] Error recording log sheet entry change. {message}", nameof(RecordLogSheetEntryChange), result.Message);
                        return result.Message;
                    }
                    return string.Empty;
                });
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "[{name}] Error recording log sheet entry change. {message}", nameof(RecordLogSheetEntryChange), ex.Message);
                return ex.Message;
            }
        }

        /// <summary>
        /// Schedules the alarm-trigger cleanup task and then the application watch task, and a
        /// failure in the first does not stop the second. If both fail with 'x' and 'y', the result
        /// is 'x | y'. An empty string means both were scheduled or had nothing to do.
        /// </summary>
        [DispId(2)]
        public string RunOpenApplicationTasks(string applicationFile, string userName, string computerName, string source)
        {
            try
            {
                // Only the application path is required here, and the method returns at this first
                // check instead of collecting messages.
                if (string.IsNullOrWhiteSpace(applicationFile))
                {
                    return "Application file path is required. ";
                }

                if (string.IsNullOrWhiteSpace(userName))
                {
                    userName = Environment.UserName;
                }
                if (string.IsNullOrWhiteSpace(computerName))
                {
                    computerName = Environment.MachineName;
                }
                if (string.IsNullOrEmpty(source))
                {
                    source = Path.GetFileName(FileUtils.GetExecutingProcessFileName());
                }

                return new ExecutionTimer(_timingLogger, nameof(RunOpenApplicationTasks)).Using(logger =>
                {
                    string err = string.Empty;

                    // The cleanup task is attributed to a qualified name built from the computer
                    // and user resolved above.
                    var cleanupResult = CleanupInvalidAlarmTriggersTask.Schedule(new CleanupInvalidAlarmTriggersTaskOptions()
                    {
                        ApplicationFilePath = applicationFile,
                        Source = SecurityUtils.GetQualifiedUserName(computerName, userName)
                    });
                    if (!cleanupResult.Success && !cleanupResult.IsNothingToDo)
                    {
                        _logger.LogError("[{name}] Error starting cleanup of invalid alarm triggers. {message}", nameof(RunOpenApplicationTasks), cleanupResult.Message);
                        err = cleanupResult.Message;
                    }

                    var watchResult = WatchApplicationTask.Schedule(new WatchApplicationTaskOptions()
                    {
                        ApplicationFilePath = applicationFile
                    });
                    if (!watchResult.Success && !watchResult.IsNothingToDo)
                    {
                        _logger.LogError("[{name}] Error starting watch application task. {message}", nameof(RunOpenApplicationTasks), watchResult.Message);
                        // The separator is inserted only when the cleanup step already left a
                        // message, so a lone watch failure comes back with no leading ' | '.
                        if (!string.IsNullOrEmpty(err)) { err += " | "; }
                        err += watchResult.Message;
                    }
                    return err;
                });
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "[{name}] Error doing on start application tasks. {message}", nameof(RunOpenApplicationTasks), ex.Message);
                return ex.Message;
            }
        }

        /// <summary>
        /// Maps a single-letter action code to a change type, case-insensitively via
        /// ToUpperInvariant. 'a' or 'I' give Created, 'E' or 'c' give Updated, and 'd' gives
        /// Deleted. Blank input, or any other text such as 'X', falls back to Updated.
        /// </summary>
        private LogSheetEntryChangeType MapFromQWAction(string changeType)
        {
            if (string.IsNullOrWhiteSpace(changeType))
            {
                return LogSheetEntryChangeType.Updated;
            }

            switch (changeType.ToUpperInvariant())
            {
                case "A":
                case "I": return LogSheetEntryChangeType.Created;
                case "E":
                case "C": return LogSheetEntryChangeType.Updated;
                case "D": return LogSheetEntryChangeType.Deleted;
            }

            return LogSheetEntryChangeType.Updated;
        }

        /// <summary>
        /// Purges the log-sheet record identified by the parsed key, with the same return contract
        /// as RecordLogSheetEntryChange: an empty string on success or nothing to do, otherwise
        /// validation, command or exception text.
        /// </summary>
        [DispId(3)]
        public string PurgeLogSheetRecord(string applicationFile, string logSheetKey, string userName, string computerName, string source)
        {
            try
            {
                var errorMessageBuilder = new StringBuilder();

                if (string.IsNullOrWhiteSpace(applicationFile))
                {
                    errorMessageBuilder.Append("Application file path is required. ");
                }
                if (string.IsNullOrWhiteSpace(logSheetKey))
                {
                    errorMessageBuilder.Append("Log sheet key is required. ");
                }

                if (!QWFileExtensions.TryParseNormalizedDateTime(logSheetKey, out var logSheetKeyDT))
                {
                    errorMessageBuilder.Append("Log sheet key is not in a valid format. '" + logSheetKey + "'. ");
                }
                if (errorMessageBuilder.Length > 0)
                {
                    _logger.LogError("[{name}] Validation error: {error}", nameof(PurgeLogSheetRecord), errorMessageBuilder);
                    return errorMessageBuilder.ToString();
                }

                if (string.IsNullOrWhiteSpace(userName))
                {
                    userName = Environment.UserName;
                }
                if (string.IsNullOrWhiteSpace(computerName))
                {
                    computerName = Environment.MachineName;
                }
                if (string.IsNullOrEmpty(source))
                {
                    source = Path.GetFileName(FileUtils.GetExecutingProcessFileName());
                }

                return new ExecutionTimer(_timingLogger, nameof(PurgeLogSheetRecord)).Using(logger =>
                {
                    var result = new LogSheetEntryPurgeCommand(applicationFile).Execute(new LogSheetEntryPurgeCommand.Options()
                    {
                        LogSheetKey = logSheetKeyDT,
                        Source = source,
                        ComputerName = computerName,
                        UserName = userName
                    });

                    if (!result.Success && !result.IsNothingToDo)
                    {
                        _logger.LogError("[{name}] Error purging log sheet record. {message}", nameof(PurgeLogSheetRecord), result.Message);
                        return result.Message;
                    }
                    return string.Empty;
                });
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "[{name}] Error purging log sheet record. {message}", nameof(PurgeLogSheetRecord), ex.Message);
                return ex.Message;
            }
        }

        /// <summary>
        /// Reads CellEditMode from the application's own options first, and the global option
        /// decides only when that returns null. Any exception is logged and reported as false.
        /// </summary>
        public bool IsCellModeEnabled(string applicationFile)
        {
            try
            {
                return new ExecutionTimer(_timingLogger, nameof(IsCellModeEnabled)).Using(logger =>
                {
                    return ApplicationOptions.GetBoolOptionValue(applicationFile, "CellEditMode") ?? GlobalOptions.GetBoolOptionValue("CellEditMode");
                });
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "[{name}] Error checking cell mode option for application file '{applicationFile}'. {message}", nameof(IsCellModeEnabled), applicationFile, ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Resolves RecalculateAlarmsOnEdit the same way as IsCellModeEnabled: an application-level
        /// value overrides the global one, and an exception yields false.
        /// </summary>
        public bool IsAlarmsRecalculatedOnEditModeEnabled(string applicationFile)
        {
            try
            {
                return new ExecutionTimer(_timingLogger, nameof(IsAlarmsRecalculatedOnEditModeEnabled)).Using(logger =>
                {
                    return ApplicationOptions.GetBoolOptionValue(applicationFile, "RecalculateAlarmsOnEdit") ?? GlobalOptions.GetBoolOptionValue("RecalculateAlarmsOnEdit");
                });
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "[{name}] Error checking recalculate alarms on edit option for application file '{applicationFile}'. {message}", nameof(IsAlarmsRecalculatedOnEditModeEnabled), applicationFile, ex.Message);
                return false;
            }
        }

        /// <summary>
        /// RecordIdentifierVariable has no global fallback: a null application value and an
        /// exception both return 0.
        /// </summary>
        public int GetRecordIdentifierVariable(string applicationFile)
        {
            try
            {
                return new ExecutionTimer(_timingLogger, nameof(GetRecordIdentifierVariable)).Using(logger =>
                {
                    return ApplicationOptions.GetIntOptionValue(applicationFile, "RecordIdentifierVariable") ?? 0;
                });
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "[{name}] Error getting record identifier variable for application file '{applicationFile}'. {message}", nameof(GetRecordIdentifierVariable), applicationFile, ex.Message);
                return 0;
            }
        }
    }
}
