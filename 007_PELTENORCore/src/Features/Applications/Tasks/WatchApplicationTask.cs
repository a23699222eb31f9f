/*
 * Validates an application file and registers it for watching, either through the message queue or
 * by running directly. Schedule validates the options, serializes them to compact JSON and
 * enqueues them under the options' topic. A handler later builds an instance whose Execute
 * validates again and registers the path with the shared ApplicationWatchService. Both paths apply
 * the same Validate rules.
 */
using System.Text.Json;
using PELTENOR.Core.Infrastructure.Messaging;
using PELTENOR.Logging;
using PELTENOR.Shared;

namespace PELTENOR.Core.Features.Applications.Tasks
{
  public sealed class WatchApplicationTask
  {
    private static readonly QWLogger _timingLogger = new(typeof(WatchApplicationTask), enableTimingLogs: true);
    private static readonly QWLogger _logger = new QWLogger(typeof(WatchApplicationTask));
    private readonly WatchApplicationTaskOptions _options;

    /// <summary>
    /// Checks in order for null options, a blank or nonexistent file path, and a path inside a
    /// temporary folder. The first failure is logged and returned; if none fails, the result is Ok.
    /// </summary>
    private static OperationResult Validate(WatchApplicationTaskOptions options)
    {
      if (options == null)
      {
        _logger.LogError("[{name}] Options are null", nameof(Validate));
        return OperationResult.InvalidParameters("Options cannot be null.");
      }

      if (string.IsNullOrWhiteSpace(options.ApplicationFilePath) || !File.Exists(options.ApplicationFilePath))
      {
        _logger.LogError("[{name}] Application file does not exist: {applicationFilePath}", nameof(Validate), options.ApplicationFilePath);
        return OperationResult.FileDoesNotExist(options.ApplicationFilePath);
      }

      if (PathUtils.IsFileInTempFolder(options.ApplicationFilePath))
      {
        _logger.LogError("[{name}] Application file path is in a temporary folder: {applicationFilePath}", nameof(Validate), options.ApplicationFilePath);
        return OperationResult.NothingToDo("Application file is in a temporary folder.");
      }

      return OperationResult.Ok();
    }

    /// <summary>
    /// Any validation result whose Success is false is returned unchanged. On success, the result
    /// carries the string form of whatever Enqueue returned.
    /// </summary>
    public static OperationResult Schedule(WatchApplicationTaskOptions options)
    {
      return new ExecutionTimer(_timingLogger, nameof(Schedule)).Using(logger =>
      {
        var validationResult = Validate(options);
        if (!validationResult.Success)
        {
          return validationResult;
        }

        QWMessageQueue queue = new QWMessageQueue();

        var optionsAsJson = JsonSerializer.Serialize(options, new JsonSerializerOptions { WriteIndented = false });

        return OperationResult.Ok(queue.Enqueue(options.Topic, optionsAsJson).ToString());
      });
    }

    public WatchApplicationTask(WatchApplicationTaskOptions options)
    {
      _options = options ?? throw new ArgumentNullException(nameof(options));
    }

    /// <summary>
    /// Validation runs again here, so a direct caller and a queued message get the same checks. On
    /// failure the message is only logged, the returned task is already complete, and nothing is
    /// registered.
    /// </summary>
    public Task Execute()
    {
      return new ExecutionTimer(_timingLogger, nameof(Execute)).Using(logger =>
      {
        var validationResult = Validate(_options);
        if (!validationResult.Success)
        {
          _logger.LogError("[{name}] Validation failed: {message}", nameof(Execute), validationResult.Message);
          return Task.CompletedTask;
        }

        ApplicationWatchService.Instance.RegisterApplication(_options.ApplicationFilePath!);

        return Task.CompletedTask;
      });
    }
  }
}
