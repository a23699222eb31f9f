/*
 * Queue payload wrapping one DocumentChangeDomainEvent; Topic matches
 * PublishDocumentChangesQWMessage.TopicKey, and a null event makes the task do nothing.
 */
using PELTENOR.Core.Features.Documents.Events;
using PELTENOR.Core.Infrastructure.Messaging;

namespace PELTENOR.Core.Features.Documents.Tasks
{
  public sealed class PublishDocumentChangesTaskOptions : QWMessageTaskOptionsBase
  {
    public override string Topic => "documentchanges.publish";

    public DocumentChangeDomainEvent? DocumentChangeEvent
    {
      get;
      set;
    }
  }

}
