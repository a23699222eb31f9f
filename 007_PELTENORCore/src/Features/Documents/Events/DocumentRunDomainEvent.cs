/*
 * Carries the data for one document run audit row: who ran it, which application, document,
 * template and output file were involved, plus an optional view and source.
 * DocumentRunDomainEventHandler queues it, and PublishDocumentRunTask stores it.
 */
using System;
using PELTENOR.Core.Infrastructure.Domain;

namespace PELTENOR.Core.Features.Documents.Events
{
  /// <summary>
  /// Domain event raised when a document run (generation) completes successfully.
  /// </summary>
  public sealed class DocumentRunDomainEvent : IDomainEvent
  {
    /// <summary>
    /// PublishedAtUtc records the construction time in UTC, while OccurredAtUtc is whatever the
    /// caller supplies, so the two can differ.
    /// </summary>
    public DocumentRunDomainEvent(
        DateTime occurredAtUtc,
        string? actorUserName,
        string applicationPath,
        Guid documentId,
        string? sourceDocumentName,
        string sourceTemplatePath,
        string outputDocumentPath,
        string? viewName = null,
        string? source = null)
    {
      PublishedAtUtc = DateTimeOffset.UtcNow;
      OccurredAtUtc = occurredAtUtc;
      ActorUserName = actorUserName;
      ApplicationPath = applicationPath;
      DocumentId = documentId;
      SourceDocumentName = sourceDocumentName;
      SourceTemplatePath = sourceTemplatePath;
      OutputDocumentPath = outputDocumentPath;
      ViewName = viewName;
      Source = source;
    }

    public DateTimeOffset PublishedAtUtc { get; }
    public DateTime OccurredAtUtc { get; }
    public string? ActorUserName { get; }
    public string ApplicationPath { get; }
    public Guid DocumentId { get; }
    public string? SourceDocumentName { get; }
    public string SourceTemplatePath { get; }
    public string OutputDocumentPath { get; }
    public string? ViewName { get; }
    public string? Source { get; }
  }
}
