/*
 * Adds a comment to an alarm trigger by storing an AlarmTriggerAction of type Comment, with the
 * commenter, the text and the application file's version. The connection string and the parsed
 * application file are each built on first use and then cached on the instance, so one command
 * object loads the file only once. Execute checks the options, the commenter and that the file
 * exists before it touches the database, and it turns any exception into a failed result.
 */
using System;
using System.IO;

using PELTENOR.Core.Data;
using PELTENOR.Data;
using PELTENOR.Data.ApplicationModels;
using PELTENOR.Logging;
using PELTENOR.Shared;

namespace PELTENOR.Core.Features.Alarms.Commands
{
    public sealed class CommentOnAlarmCommand
    {
        private static readonly QWLogger _logger = new QWLogger(typeof(CommentOnAlarmCommand), false);
        private static readonly QWLogger _timingLogger = new QWLogger(typeof(CommentOnAlarmCommand), true);

        /// <summary>
        /// Filled lazily by ConnectionString; a blank value is rebuilt on the next read.
        /// </summary>
        private string? _connectionString;
        private readonly string _qwApplicationFilePath;
        private PELTENOR.LegacyCOM.Interop.QWAccess60.QWTFileInfo? _applicationFileInfo;
        /// <summary>
        /// Loaded on first read, which happens inside Execute's try block, so a load error becomes
        /// a failed result rather than an exception.
        /// </summary>
        private PELTENOR.LegacyCOM.Interop.QWAccess60.QWTFileInfo ApplicationFileInfo
        {
            get
            {
                if (_applicationFileInfo == null)
                {
                    _applicationFileInfo = PELTENOR.LegacyCOM.Interop.QWAccess60.QWTFileInfo.Load(_qwApplicationFilePath, false);
                }
                return _applicationFileInfo;
            }
        }

        private string ConnectionString
        {
            get
            {
                if (string.IsNullOrWhiteSpace(_connectionString))
                {
                    _connectionString = QWApplicationDbContext.BuildConnectionString(_qwApplicationFilePath);
                }
                return _connectionString;
            }
        }

        public CommentOnAlarmCommand(string qwApplicationFilePath)
        {
            _qwApplicationFilePath = qwApplicationFilePath;
        }

        public OperationResult Execute(Options options)
        {
            return new ExecutionTimer(_timingLogger, nameof(Execute)).Using((timer) =>
            {
                if (options == null)
                {
                    _logger.LogError("[{name}] Options cannot be null.", nameof(Execute));
                    return OperationResult.Fail("Options cannot be null.");
                }

                if (string.IsNullOrWhiteSpace(options.CommentBy))
                {
                    _logger.LogError("[{name}] You must specify who commented on the alarm.", nameof(Execute));
                    return OperationResult.Fail("You must specify who commented on the alarm.");
                }

                // Checked before the lazy connection string or file load runs, so a missing file
                // fails here with its path in the message.
                if (!File.Exists(_qwApplicationFilePath))
                {
                    _logger.LogError("[{name}] Application file does not exist at path: {path}", nameof(Execute), _qwApplicationFilePath);
                    return OperationResult.Fail($"Application file does not exist at path: {_qwApplicationFilePath}");
                }

                try
                {
                    // Writable: the context is used below to add and save a row (a read-only one
                    // fails with "attempt to write a readonly database").
                    using (var context = QWDbContextFactory.CreateApplication(ConnectionString, trackChanges: false, readOnly: false))
                    {
                        var alarmTriggerAction = new AlarmTriggerAction
                        {
                            AlarmTriggerId = options.AlarmTriggerId,
                            CreatedAtUtc = DateTime.UtcNow,
                            CreatedBy = options.CommentBy,
                            Type = AlarmTriggerActionTypes.Comment.ToString(),
                            Value = options.Comment,
                            AppSchemaVersion = ApplicationFileInfo.Version
                        };

                        context.AlarmTriggerActions.Add(alarmTriggerAction);

                        // SaveChanges returns the number of rows written. Zero means the comment
                        // was not stored, and that is reported as a failure.
                        var rowsAffected = context.SaveChanges();
                        return (rowsAffected > 0) ? OperationResult.Ok() : OperationResult.Fail("Failed to comment on alarm.");
                    }
                }
                catch (Exception ex)
                {
                    // Failures from the file load, the context and the save all end here; the
                    // exception text is appended to the returned message.
                    _logger.LogError(ex, "[{name}] Failed to comment on the alarm.", nameof(Execute));
                    return OperationResult.Fail("Failed to comment on the alarm.: " + ex.Message);
                }
            });

        }


        public sealed class Options
        {
            /// <summary>
            /// Gets the unique identifier for the alarm trigger associated with this instance.
            /// </summary>
            public Guid AlarmTriggerId { get; set; }

            /// <summary>
            /// Required: Execute rejects a blank value before any database work.
            /// </summary>
            public string CommentBy { get; set; }

            public string Comment { get; set; }
        }
    }
}
