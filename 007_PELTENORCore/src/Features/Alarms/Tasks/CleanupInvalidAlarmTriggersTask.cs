/*
 * Schedules and runs the cleanup of invalid alarm triggers for one application file through the
 * message queue. Schedule validates the options, refuses when a message with the same
 * ApplicationFilePath is already queued on the topic, then serializes the options to JSON and
 * enqueues them, returning the message id. The options' Topic returns the handler's TopicKey,
 * which ties enqueued messages to the handler that later constructs this task and calls Execute.
 * Execute repeats the file, temp-folder and alarms-enabled checks, runs
 * CleanupInvalidAlarmTriggersCommand, and touches the application data file only when that command
 * succeeds.
 */
using PELTENOR.Core.Configuration.Options;
using PELTENOR.Core.Features.Alarms.Commands;
using PELTENOR.Core.Infrastructure.Messaging;
using PELTENOR.Logging;
using PELTENOR.Shared;
using System;
using System.Collections.Generic;
using System.IO;
using System.Text.Json;
using System.Threading.Tasks;

namespace PELTENOR.Core.Features.Alarms.Tasks
{
    /// <summary>
    /// Schedule serializes this whole object as the message payload; the duplicate check uses
    /// nameof(ApplicationFilePath) as its filter key.
    /// </summary>
    public sealed class CleanupInvalidAlarmTriggersTaskOptions : QWMessageTaskOptionsBase
    {
        public override string Topic
        {
            // Returning the handler's TopicKey means Schedule enqueues onto the same topic the
            // handler reports through its Topic property.
            get => CleanupInvalidAlarmTriggersQWMessage.TopicKey;
        }
        public string ApplicationFilePath { get; set; }

        /// <summary>
        /// Defines the source action that triggered this cleanup run.
        /// </summary>
        public string Source { get; set; } = null;
    }


    /// <summary>
    /// Task used to clean up invalid alarm triggers for some specific application
    /// </summary>
    public sealed class CleanupInvalidAlarmTriggersTask
    {
        readonly CleanupInvalidAlarmTriggersTaskOptions _options;

        /// <summary>
        /// This logger gets the extra true argument and is used only by the ExecutionTimer
        /// wrappers; _logger carries the diagnostic messages.
        /// </summary>
        private static readonly QWLogger _timingLogger = new QWLogger(typeof(CleanupInvalidAlarmTriggersTask), true);
        private static readonly QWLogger _logger = new QWLogger(typeof(CleanupInvalidAlarmTriggersTask));

        /// <summary>
        /// The null check must come first because every later check reads
        /// options.ApplicationFilePath; the first failing check returns, so only one reason is
        /// reported.
        /// </summary>
        private static OperationResult Validate(CleanupInvalidAlarmTriggersTaskOptions options)
        {
            if (options == null)
            {
                _logger.LogError("[{name}] Options cannot be null.", nameof(Validate));
                return OperationResult.InvalidParameters("Options cannot be null.");
            }
            // File.Exists returns false for a null or empty path, so such a path is reported here
            // as a missing file instead of throwing.
            if (!File.Exists(options.ApplicationFilePath))
            {
                _logger.LogWarning("[{name}] Application file '{applicationFile}' does not exist. Skipping scheduling of cleanup of invalid alarm triggers.", 
                                    nameof(Validate), options.ApplicationFilePath);
                return OperationResult.NothingToDo("Application file does not exist.");
            }
            if (PathUtils.IsFileInTempFolder(options.ApplicationFilePath))
            {
                _logger.LogWarning("[{name}] Application file '{applicationFile}' is in a temporary folder. Skipping scheduling of cleanup of invalid alarm triggers.", 
                                    nameof(Validate), options.ApplicationFilePath);
                return OperationResult.NothingToDo("Application file is in a temporary folder.");
            }
            if (!GlobalOptions.Create().EnableAlarms)
            {
                _logger.LogInfo("[{name}] Alarms are disabled in global settings. Skipping scheduling calculation for application '{applicationFile}'",
                                    nameof(Validate), options.ApplicationFilePath);
                return OperationResult.NothingToDo("Alarms are disabled in global settings");
            }
            return OperationResult.Ok("");
        }

        /// <summary>
        /// Schedules the cleanup of invalid alarm triggers for the application file path specified in the options.
        /// </summary>
        /// <param name="options">The options containing the app file path.</param>
        /// <returns>An <see cref="OperationResult"/> indicating the success or failure of the scheduling operation.</returns>
        public static OperationResult Schedule(CleanupInvalidAlarmTriggersTaskOptions options)
        {
            // The timer wraps the body and returns the lambda's result; the lambda's parameter is
            // not used, and messages go through _logger.
            return new ExecutionTimer(_timingLogger, nameof(Schedule)).Using(logger /* this is intentional: timer should be a local name */ =>
            {
                _logger.LogInfo("[{name}] Scheduling {type} for application file '{applicationFile}'",
                                    nameof(Schedule), nameof(CleanupInvalidAlarmTriggersTask), options.ApplicationFilePath);

                // Any result whose Success is false is returned to the caller unchanged.
                var validation = Validate(options);
                if (!validation.Success)
                {
                    return validation;
                }

                // If the queue lookup throws, IsAnyCleanAlarmTriggersStarted logs the error and
                // returns false, so scheduling goes on to enqueue.
                if(IsAnyCleanAlarmTriggersStarted(options.ApplicationFilePath))
                {
                    _logger.LogWarning("[{name}] A clean invalid alarm triggers task is already started for application file '{applicationFile}'. Skipping scheduling.",
                                        nameof(Schedule), options.ApplicationFilePath);
                    return OperationResult.NothingToDo("A clean invalid alarm triggers task is already started for application file '" + options.ApplicationFilePath + "'.");
                }

                var messageQueueService = new QWMessageQueue();
                // The serialized payload includes ApplicationFilePath, Source and the read-only
                // Topic.
                var messageData = JsonSerializer.Serialize(options, new JsonSerializerOptions()
                {
                    WriteIndented = false
                });
                var messageId = messageQueueService.Enqueue(options.Topic, messageData);
                // The message id is returned as the result message, so a caller can find it in the
                // OperationResult.
                return OperationResult.Ok(messageId.ToString());
            });
        }

        /// <summary>
        /// Determines whether any "clean" operation for alarm triggers is currently active for the specified application
        /// file.
        /// </summary>
        /// <param name="applicationFile">The path to the application file for which to check the status of alarm trigger cleanup operations. Cannot be <see
        /// langword="null"/> or empty.</param>
        /// <returns><see langword="true"/> if a "clean" alarm triggers operation is currently active for the specified
        /// application file; otherwise, <see langword="false"/>.</returns>
        public static bool IsAnyCleanAlarmTriggersStarted(string applicationFile)
        {
            // Matches queued messages by topic plus an ApplicationFilePath entry equal to
            // applicationFile; any exception is logged and counted as not started.
            return new ExecutionTimer(_timingLogger, nameof(IsAnyCleanAlarmTriggersStarted)).Using(logger /* this is intentional: timer should be a local name */ =>
            {
                try
                {
                    var messageQueueService = new QWMessageQueue();
                    return messageQueueService.IsMessageInQueue(CleanupInvalidAlarmTriggersQWMessage.TopicKey,
                                                                new Dictionary<string, string>()
                                                                {
                                                                    [nameof(CleanupInvalidAlarmTriggersTaskOptions.ApplicationFilePath)] = applicationFile
                                                                });
                }
                catch (Exception ex)
                {
                    _logger.LogError(ex, "[{name}] Failed to check if cleaning alarm triggers is started for application file '{applicationFile}'",
                                    nameof(IsAnyCleanAlarmTriggersStarted), applicationFile);
                    return false;
                }
            });
        }

        public CleanupInvalidAlarmTriggersTask(CleanupInvalidAlarmTriggersTaskOptions options)
        {
            // Rejecting null here lets Execute read _options without further checks.
            this._options = options ?? throw new ArgumentNullException(nameof(options));
        }

        /// <summary>
        /// All work runs synchronously inside the timer, and every path returns Task.CompletedTask,
        /// so the returned task is already finished.
        /// </summary>
        public Task Execute()
        {
            return new ExecutionTimer(_timingLogger, nameof(this.Execute)).Using(logger /* this is intentional: timer should be a local name */ =>
            {
                _logger.LogInfo("[{name}] Executing {type} for application file '{applicationFile}'", 
                                    nameof(this.Execute), nameof(CleanupInvalidAlarmTriggersTask), _options.ApplicationFilePath);

                // Checks are repeated because the handler builds this task without calling
                // Validate, and the file or settings may have changed since the message was
                // enqueued.
                if (!File.Exists(_options.ApplicationFilePath))
                {
                    _logger.LogWarning("[{name}] Application file '{applicationFile}' does not exist. Skipping cleanup of invalid alarm triggers.", 
                                    nameof(Execute), _options.ApplicationFilePath);
                    return Task.CompletedTask;
                }
                if (PathUtils.IsFileInTempFolder(_options.ApplicationFilePath))
                {
                    _logger.LogWarning("[{name}] Application file '{applicationFile}' is in a temporary folder. Skipping cleanup of invalid alarm triggers.", 
                                    nameof(Execute), _options.ApplicationFilePath);
                    return Task.CompletedTask;
                }
                if (!GlobalOptions.Create().EnableAlarms)
                {
                    _logger.LogWarning("[{name}] Alarms are disabled in global settings.", nameof(this.Execute));
                    return Task.CompletedTask;
                }
                var command = new CleanupInvalidAlarmTriggersCommand(_options.ApplicationFilePath);
                var result = command.Execute(new CleanupInvalidAlarmTriggersCommand.Options() { Source = _options.Source});
                // On failure the method returns silently; the data file is touched only after a
                // successful cleanup.
                if(result.Success)
                {
                    _options.ApplicationFilePath.TouchApplicationDataFile();
                }
                return Task.CompletedTask;
            });            
        }
    }
}
