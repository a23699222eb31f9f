/*
 * Records a Clear action in the application database for each given alarm-trigger id, saving them
 * all together. Validate rejects null options, returns nothing-to-do for a null or empty id list,
 * and fills a blank Source with the qualified user name. The connection string and the application
 * file info are built lazily and cached. Both are public, so callers that share this instance
 * reuse them.
 */
#nullable enable
using PELTENOR.Data;
using PELTENOR.Data.ApplicationModels;
using PELTENOR.LegacyCOM.Interop.QWAccess60;
using PELTENOR.Logging;
using PELTENOR.Shared;
using System;
using System.Collections.Generic;

namespace PELTENOR.Core.Features.Alarms.Commands;

public sealed class ClearAlarmTriggersCommand
{
    private static readonly QWLogger _logger = new(typeof(ClearAlarmTriggersCommand), false);
    private static readonly QWLogger _timingLogger = new(typeof(ClearAlarmTriggersCommand), true);

    private string? _connectionString;
    private readonly string _qwApplicationFilePath;
    private QWTFileInfo? _applicationFileInfo;

    public string ApplicationFilePath => _qwApplicationFilePath;

    /// <summary>
    /// Loaded from the application file on first read and then kept. Its Version is stamped on
    /// every action as AppSchemaVersion.
    /// </summary>
    public QWTFileInfo ApplicationFileInfo
    {
        get
        {
            _applicationFileInfo ??= QWTFileInfo.Load(_qwApplicationFilePath, false);
            return _applicationFileInfo;
        }
    }

    /// <summary>
    /// Public so that the deleted-variables command reads the same cached value through this
    /// instance.
    /// </summary>
    public string ConnectionString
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

    public ClearAlarmTriggersCommand(string qwApplicationFilePath)
    {
        _qwApplicationFilePath = qwApplicationFilePath;
    }

    private OperationResult Validate(Options options)
    {
        if (options == null)
        {
            _logger.LogError("[{name}] Options cannot be null.", nameof(Validate));
            return OperationResult.InvalidParameters("Options cannot be null.");
        }

        if (options.AlarmTriggers == null || options.AlarmTriggers.Count < 1)
        {
            _logger.LogInfo("[{name}] No new active alarm triggers to clear.", nameof(Validate));
            return OperationResult.NothingToDo("No new active alarm triggers to clear.");
        }

        if (string.IsNullOrWhiteSpace(options.Source))
        {
            options.Source = SecurityUtils.GetQualifiedUserName();
        }

        return OperationResult.Ok();
    }

    public OperationResult Execute(Options options)
    {
        return new ExecutionTimer(_timingLogger).Using(logger =>
        {
            OperationResult result = Validate(options);

            if (!result.Success)
            {
                return result;
            }

            List<AlarmTriggerAction> actions = [];
            // One UTC timestamp is taken before the loop, so every action in a run carries the
            // same CreatedAtUtc.
            DateTime now = DateTime.UtcNow;

            // Ids are not checked against existing actions or deduplicated here, so each
            // occurrence yields its own Clear action. The callers shown in this document query
            // only for triggers that have no Clear action yet.
            foreach (Guid id in options.AlarmTriggers)
            {
                _logger.LogInfo("[{name}] Clearing active alarm trigger '{id}'", nameof(Execute), id);

                var action = new AlarmTriggerAction
                {
                    AlarmTriggerId = id,
                    Type = AlarmTriggerActionTypes.Clear.ToString(),
                    CreatedAtUtc = now,
                    CreatedBy = options.Source!,
                    Value = options.Reason!,
                    AppSchemaVersion = ApplicationFileInfo.Version
                };

                actions.Add(action);
            }

            // The writable context opens only after all actions are built, and a single
            // SaveChanges inserts them together.
            using (QWApplicationDbContext context = Data.QWDbContextFactory.CreateApplication(ConnectionString, false))
            {
                _logger.LogDebug("[{name}] Saving cleared alarm triggers", nameof(Execute));
                context.AlarmTriggerActions.AddRange(actions);
                context.SaveChanges();
            }

            return OperationResult.Ok();
        });
    }

    public sealed class Options
    {
        public IReadOnlyList<Guid>? AlarmTriggers { get; set; }
        public string? Reason { get; set; }
        public string? Source { get; set; }
    }
}
