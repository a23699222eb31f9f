/*
 * Defines the immutable event that describes a tracked document change, and the handler that
 * forwards it to the local message queue. The handler wraps each event in
 * PublishDocumentChangesTaskOptions and enqueues it. The audit row is therefore written by
 * PublishDocumentChangesTask when that message is handled, not inside Handle.
 */
using System;
using PELTENOR.Core.Features.Documents.Tasks;
using PELTENOR.Core.Infrastructure.Domain;
using PELTENOR.Core.Infrastructure.Messaging;
using PELTENOR.Logging;
using PELTENOR.Shared;

namespace PELTENOR.Core.Features.Documents.Events
{
  /// <summary>
  /// Domain event raised when a document change (record creation, update, or deletion) occurs.
  /// </summary>
  public sealed class DocumentChangeDomainEvent : IDomainEvent
  {
    /// <summary>
    /// PublishedAtUtc is stamped with the construction time, while OccurredAtUtc comes from the
    /// caller. Events built in one loop share the caller's OccurredAtUtc, but each gets its own
    /// publish time.
    /// </summary>
    public DocumentChangeDomainEvent(
        DateTime occurredAtUtc,
        Guid changeId,
        string changeType,
        string? sourceDocumentName,
        Guid documentId,
        string? actorUserName,
        string documentEntity,
        string applicationPath,
        string? source = null)
    {
      PublishedAtUtc = DateTimeOffset.UtcNow;
      ChangeId = changeId;
      ChangeType = changeType;
      OccurredAtUtc = occurredAtUtc;
      ActorUserName = actorUserName;
      SourceDocumentName = sourceDocumentName;
      DocumentId = documentId;
      DocumentEntity = documentEntity;
      ApplicationPath = applicationPath;
      Source = source;
    }

    public DateTimeOffset PublishedAtUtc { get; }
    public DateTime OccurredAtUtc { get; }
    public Guid ChangeId { get; }
    public string ChangeType { get; }
    public string? ActorUserName { get; }
    public string ApplicationPath { get; }
    public string? SourceDocumentName { get; }
    public Guid DocumentId { get; }
    public string DocumentEntity { get; }
    public string? Source { get; }
  }

  public sealed class DocumentChangeDomainEventHandler : DomainEventHandler<DocumentChangeDomainEvent>
  {
    private static readonly QWLogger _timingLogger = new QWLogger(typeof(DocumentChangeDomainEventHandler));

    /// <summary>
    /// The callback returns Ok once the options are handed to the queue; the outcome of the enqueue
    /// is not inspected.
    /// </summary>
    public override OperationResult Handle(DocumentChangeDomainEvent domainEvent, CancellationToken ct)
    {
      return new ExecutionTimer(_timingLogger, nameof(Handle)).Using(logger =>
      {
        PublishDocumentChangesTaskOptions options = new PublishDocumentChangesTaskOptions
        {
          DocumentChangeEvent = domainEvent,
        };

        // Fire and forget enqueue to local message queue
        QWMessageQueue.Enqueue(options);

        return OperationResult.Ok();
      });
    }
  }
}
