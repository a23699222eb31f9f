/*
 * Queue payload wrapping one DocumentRunDomainEvent; Topic matches
 * PublishDocumentRunQWMessage.TopicKey, and a null event makes the task do nothing.
 */
using PELTENOR.Core.Features.Documents.Events;
using PELTENOR.Core.Infrastructure.Messaging;

namespace PELTENOR.Core.Features.Documents.Tasks
{
  public sealed class PublishDocumentRunTaskOptions : QWMessageTaskOptionsBase
  {
    public override string Topic => "documentrun.publish";

    public DocumentRunDomainEvent? DocumentRunEvent
    {
      get;
      set;
    }
  }
}
