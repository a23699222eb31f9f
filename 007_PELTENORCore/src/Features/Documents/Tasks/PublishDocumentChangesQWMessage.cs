/*
 * Handles "documentchanges.publish" messages by building a PublishDocumentChangesTask from the
 * options and calling its Execute.
 */
using PELTENOR.Core.Infrastructure.Messaging;

namespace PELTENOR.Core.Features.Documents.Tasks
{
  public sealed class PublishDocumentChangesQWMessage : QWMessageHandlerBase<PublishDocumentChangesTaskOptions>
  {
    public const string TopicKey = "documentchanges.publish";
    public override string Topic => TopicKey;

    protected override void Handle(PublishDocumentChangesTaskOptions options)
    {
      var task = new PublishDocumentChangesTask(options);
      task.Execute();
    }
  }
}
