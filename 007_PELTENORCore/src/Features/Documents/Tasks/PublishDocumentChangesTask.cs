/*
 * Writes one DocumentAuditLog row for a queued document change event. Execute opens an audit-log
 * context for the event's application path and takes the lock from
 * DbExclusiveFileLock.AcquireWhenSingleWriterEnforced. It then logs the change and saves the row.
 * Using declarations unwind in reverse order, so the lock is released before the context is
 * disposed.
 */
using PELTENOR.Core.Data;
using PELTENOR.Data;
using PELTENOR.Data.AuditLogModels;
using PELTENOR.Logging;
using PELTENOR.Shared;
using PELTENOR.Core.Configuration.Options;

namespace PELTENOR.Core.Features.Documents.Tasks
{
  public sealed class PublishDocumentChangesTask
  {
    private static readonly QWLogger _logger = new QWLogger(typeof(PublishDocumentChangesTask));
    private static readonly QWLogger _timingLogger = new(typeof(PublishDocumentChangesTask), enableTimingLogs: true);
    private readonly PublishDocumentChangesTaskOptions _options;

    public PublishDocumentChangesTask(PublishDocumentChangesTaskOptions options)
    {
      _options = options ?? throw new ArgumentNullException(nameof(options));
    }

    public Task Execute()
    {
      // A missing event only produces a warning: no context is opened and nothing is written.
      if (_options.DocumentChangeEvent == null)
      {
        _logger.LogWarning("[{name}] No document change event data to process", nameof(Execute));

        return Task.CompletedTask;
      }

      new ExecutionTimer(_timingLogger, nameof(Execute)).Using(logger =>
      {

        using QWAuditLogsDbContext context =
              QWDbContextFactory.CreateAuditLog(
                SharedConfigOptions.Create().Connections,
                _options.DocumentChangeEvent.ApplicationPath);

        using var _ = DbExclusiveFileLock.AcquireWhenSingleWriterEnforced(
            context,
            timeout: TimeSpan.FromMinutes(5),  // max wait time
            retryDelay: TimeSpan.FromSeconds(1)  // how often to retry
        );

        {
          // The Application column falls back to N/A when the file name helper returns an empty or
          // whitespace string.
          var application = FileUtils.SafeGetFileName(_options.DocumentChangeEvent.ApplicationPath);
          application = string.IsNullOrWhiteSpace(application) ? "N/A" : application;

          _logger.LogInfo(
            "[{name}] Publishing document change event for DocumentName: {documentName}, ChangeType: {changeType}",
            nameof(Execute),
            _options.DocumentChangeEvent.SourceDocumentName,
            _options.DocumentChangeEvent.ChangeType);

          // Source defaults to the task name when the event carries none; the other columns are
          // copied from the event as they are.
          DocumentAuditLog log = new DocumentAuditLog
          {
            ChangeId = _options.DocumentChangeEvent.ChangeId,
            DocumentId = _options.DocumentChangeEvent.DocumentId,
            ChangeType = _options.DocumentChangeEvent.ChangeType,
            OccurredAtUtc = _options.DocumentChangeEvent.OccurredAtUtc,
            ActorUserName = _options.DocumentChangeEvent.ActorUserName,
            SourceDocumentName = _options.DocumentChangeEvent.SourceDocumentName,
            MachineName = Environment.MachineName,
            Source = _options.DocumentChangeEvent.Source ?? "PublishDocumentChangesTask",
            ApplicationPath = _options.DocumentChangeEvent.ApplicationPath,
            Application = application,
            DocumentEntity = _options.DocumentChangeEvent.DocumentEntity
          };

          context.DocumentAuditLogs.Add(log);
          // SaveChanges runs while the lock is still held, so the insert happens inside the locked
          // window.
          context.SaveChanges();
        }

      });

      return Task.CompletedTask;
    }

  }
}
