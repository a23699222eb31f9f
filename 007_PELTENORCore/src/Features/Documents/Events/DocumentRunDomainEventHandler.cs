/*
 * Forwards each DocumentRunDomainEvent to the local message queue wrapped in
 * PublishDocumentRunTaskOptions, so PublishDocumentRunTask writes the audit row when the message
 * is handled.
 */
using PELTENOR.Core.Features.Documents.Tasks;
using PELTENOR.Core.Infrastructure.Domain;
using PELTENOR.Logging;
using PELTENOR.Shared;
using PELTENOR.Core.Infrastructure.Messaging;

namespace PELTENOR.Core.Features.Documents.Events
{
  public sealed class DocumentRunDomainEventHandler : DomainEventHandler<DocumentRunDomainEvent>
  {
    private static readonly QWLogger _timingLogger = new QWLogger(typeof(DocumentRunDomainEventHandler));

    /// <summary>
    /// The callback returns Ok whatever the enqueue does.
    /// </summary>
    public override OperationResult Handle(DocumentRunDomainEvent domainEvent, CancellationToken ct)
    {
      return new ExecutionTimer(_timingLogger, nameof(Handle)).Using(logger =>
      {
        PublishDocumentRunTaskOptions options = new PublishDocumentRunTaskOptions
        {
          DocumentRunEvent = domainEvent,
        };

        // Fire and forget enqueue to local message queue
        QWMessageQueue.Enqueue(options);

        return OperationResult.Ok();
      });
    }
  }
}
