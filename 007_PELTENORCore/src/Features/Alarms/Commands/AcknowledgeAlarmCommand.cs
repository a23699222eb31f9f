/*
 * Records that a user acknowledged an existing alarm trigger by inserting one acknowledgement
 * action row into the application database, then schedules a notification task. Execute runs
 * Validate first and stops at the first failed check. It then opens a database context from a
 * connection string derived from the application file path, saves the action stamped with the
 * application file's version, and schedules notifications only after a successful save. The
 * connection string and file info are built lazily on first use and cached for the life of the
 * command instance.
 */
using Microsoft.EntityFrameworkCore;
using PELTENOR.Core.Data;
using PELTENOR.Core.Features.Alarms.Tasks;
using PELTENOR.Data;
using PELTENOR.Data.ApplicationModels;
using PELTENOR.LegacyCOM.Interop.QWAccess60;
using PELTENOR.Logging;
using PELTENOR.Shared;
using System;
using System.IO;

namespace PELTENOR.Core.Features.Alarms.Commands
{
    /// <summary>
    /// Records an acknowledgement action for an existing alarm trigger.
    /// </summary>
    public sealed class AcknowledgeAlarmCommand
    {
        /// <summary>
        /// Both loggers use this type; the timing one is handed to ExecutionTimer so the duration
        /// of Execute is logged separately from error messages.
        /// </summary>
        private static readonly QWLogger _logger = new QWLogger(typeof(AcknowledgeAlarmCommand), useTiming: false);
        private static readonly QWLogger _timingLogger = new QWLogger(typeof(AcknowledgeAlarmCommand), useTiming: true);

        /// <summary>
        /// Built on first use from the application file path and then reused; a null or whitespace
        /// value causes it to be rebuilt on the next read.
        /// </summary>
        private string? _connectionString;
        private readonly string _qwApplicationFilePath;
        /// <summary>
        /// Loaded once on first read and cached. It is first read while building the action, after
        /// Validate has confirmed the file exists.
        /// </summary>
        private QWTFileInfo? _applicationFileInfo;
        private QWTFileInfo ApplicationFileInfo
        {
            get
            {
                if(_applicationFileInfo == null)
                {
                    _applicationFileInfo = QWTFileInfo.Load(_qwApplicationFilePath, false);
                }
                return _applicationFileInfo;
            }
        }

        public AcknowledgeAlarmCommand(string qwApplicationFilePath)
        {
            _qwApplicationFilePath = qwApplicationFilePath;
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

        /// <summary>
        /// The acknowledging user's CreatedBy value is passed as the source of the scheduled
        /// notification task.
        /// </summary>
        private void TriggerPendingNotifications(string source)
        {
            SendAlarmsNotificationTask.Schedule(_qwApplicationFilePath, source);
        }

        /// <summary>
        /// Checks run in order and the first failure is returned. The file check comes last, so
        /// null options never reach File.Exists.
        /// </summary>
        private OperationResult Validate(Options options)
        {
            if(options == null)
            {
                _logger.LogError("[{name}] Options cannot be null.", nameof(Validate));
                return OperationResult.InvalidParameters("Options cannot be null.");
            }
            // A default Guid is rejected here; whether the trigger actually exists is left to the
            // database save.
            if (options.AlarmTriggerId == Guid.Empty)
            {
                _logger.LogError("[{name}] AlarmTriggerId must be a valid GUID.", nameof(Validate));
                return OperationResult.InvalidParameters($"AlarmTriggerId must be a valid GUID.");
            }
            if (string.IsNullOrWhiteSpace(options.CreatedBy))
            {
                _logger.LogError("[{name}] CreatedBy cannot be null or empty.", nameof(Validate));
                return OperationResult.InvalidParameters("CreatedBy cannot be null or empty.");
            }
            if (!File.Exists(_qwApplicationFilePath))
            {
                _logger.LogError("[{name}] Application file does not exist at path: {path}", nameof(Validate), _qwApplicationFilePath);
                return OperationResult.FileDoesNotExist(_qwApplicationFilePath);
            }

            return OperationResult.Ok("");
        }

        public OperationResult Execute(Options options)
        {
            return new ExecutionTimer(_timingLogger, nameof(Execute)).Using<OperationResult>(timer =>
            {
                var validationResult = Validate(options);
                if(!validationResult.Success)
                {
                    return validationResult;
                }

                try
                {
                    OperationResult result;
                    // The context is disposed before notifications are scheduled, so the save has
                    // finished before any task is queued.
                    using (var db = QWDbContextFactory.CreateApplication(ConnectionString, false, true))
                    {
                        var action = new AlarmTriggerAction
                        {
                            AlarmTriggerId = options.AlarmTriggerId,
                            CreatedBy = options.CreatedBy,
                            CreatedAtUtc = DateTime.UtcNow,
                            AcknowledgedBy = options.AcknowledgedBy,
                            Type = AlarmTriggerActionTypes.Acknowledged.ToString(),
                            Value = options.Comment,
                            AppSchemaVersion = ApplicationFileInfo.Version
                        };
                        db.AlarmTriggerActions.Add(action);
                        // SaveChanges returns the number of entries written. Since exactly one row
                        // is added, 1 means success and 0 is reported as a failure.
                        result = db.SaveChanges() > 0 ? OperationResult.Ok("") : OperationResult.Fail("Failed to acknowledge alarm.");
                    }

                    if (result.Success)
                    {
                        TriggerPendingNotifications(options.CreatedBy);
                    }

                    return result;
                }
                catch (Exception ex)
                {
                    // Any exception from creating the context, loading the file, saving or
                    // scheduling ends here. If scheduling throws after a successful save, the
                    // caller gets a failure even though the row was stored.
                    _logger.LogError(ex, "[{name}] Failed to acknowledge alarm.", nameof(Execute));
                    return OperationResult.Fail("Failed to acknowledge alarm.: " + ex.Message);
                }
            });
        }

        /// <summary>
        /// Only AlarmTriggerId and CreatedBy are validated; AcknowledgedBy and Comment may be null
        /// and are stored as given.
        /// </summary>
        public sealed class Options
        {
            public Guid AlarmTriggerId { get; set; }
            public string AcknowledgedBy { get; set; }
            public string CreatedBy { get; set; }
            public string Comment { get; set; }
        }
    }
}
