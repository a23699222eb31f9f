/*
 * Writes one DocumentRunAuditLog row for a queued document run event, including a SHA-256 hash of
 * the output file. Execute opens the audit-log context for the event's application path and takes
 * the lock from DbExclusiveFileLock.AcquireWhenSingleWriterEnforced, waiting up to five minutes.
 * It then hashes the output, logs, and saves. The lock is released before the context is disposed.
 */
using PELTENOR.Core.Data;
using PELTENOR.Data;
using PELTENOR.Data.AuditLogModels;
using PELTENOR.Logging;
using PELTENOR.Shared;
using PELTENOR.Core.Configuration.Options;

namespace PELTENOR.Core.Features.Documents.Tasks
{
  public sealed class PublishDocumentRunTask
  {
    private static readonly QWLogger _logger = new QWLogger(typeof(PublishDocumentRunTask));
    private static readonly QWLogger _timingLogger = new(typeof(PublishDocumentRunTask), enableTimingLogs: true);
    private readonly PublishDocumentRunTaskOptions _options;

    public PublishDocumentRunTask(PublishDocumentRunTaskOptions options)
    {
      _options = options ?? throw new ArgumentNullException(nameof(options));
    }

    public Task Execute()
    {
      // With no event, the method logs a warning and returns without touching the database.
      if (_options.DocumentRunEvent == null)
      {
        _logger.LogWarning("[{name}] No document run event data to process", nameof(Execute));

        return Task.CompletedTask;
      }

      new ExecutionTimer(_timingLogger, nameof(Execute)).Using(logger =>
      {

        using QWAuditLogsDbContext context =
              QWDbContextFactory.CreateAuditLog(
                SharedConfigOptions.Create().Connections,
                _options.DocumentRunEvent.ApplicationPath);

        using var _ = DbExclusiveFileLock.AcquireWhenSingleWriterEnforced(
            context,
            timeout: TimeSpan.FromMinutes(5),  // max wait time
            retryDelay: TimeSpan.FromSeconds(1)
        );

        {
          // Application is the file name of the application path, or N/A when that comes back
          // blank.
          var application = FileUtils.SafeGetFileName(_options.DocumentRunEvent.ApplicationPath);
          application = string.IsNullOrWhiteSpace(application) ? "N/A" : application;

          string? documentHash;
          // The hash is computed inside the locked region, so a large output file lengthens the
          // time the lock is held. The Boolean result is not used; whatever the out value holds,
          // possibly null, is logged and stored.
          FileUtils.TryComputeSha256Hash(_options.DocumentRunEvent.OutputDocumentPath, out documentHash);

          _logger.LogInfo(
            "[{name}] Publishing document run event for DocumentName: {documentName}, Hash: {outputDocumentFileHash}",
            nameof(Execute),
            _options.DocumentRunEvent.SourceDocumentName,
            documentHash);

          // Source falls back to the task name when the event carries none. The template path,
          // output path and view name are copied from the event unchanged.
          DocumentRunAuditLog log = new DocumentRunAuditLog
          {
            DocumentId = _options.DocumentRunEvent.DocumentId,
            OccurredAtUtc = _options.DocumentRunEvent.OccurredAtUtc,
            ActorUserName = _options.DocumentRunEvent.ActorUserName,
            SourceDocumentName = _options.DocumentRunEvent.SourceDocumentName,
            MachineName = Environment.MachineName,
            Source = _options.DocumentRunEvent.Source ?? "PublishDocumentRunTask",
            ApplicationPath = _options.DocumentRunEvent.ApplicationPath,
            Application = application,
            ViewName = _options.DocumentRunEvent.ViewName,
            OutputDocumentPath = _options.DocumentRunEvent.OutputDocumentPath,
            SourceTemplatePath = _options.DocumentRunEvent.SourceTemplatePath,
            OutputDocumentFileHash = documentHash
          };

          context.DocumentRunAuditLogs.Add(log);
          context.SaveChanges();
        }
      });

      return Task.CompletedTask;
    }
  }
}
