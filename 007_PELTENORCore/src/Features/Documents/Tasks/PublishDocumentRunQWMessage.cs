/*
 * Handles "documentrun.publish" messages by building a PublishDocumentRunTask from the options and
 * calling its Execute.
 */
using PELTENOR.Core.Infrastructure.Messaging;

namespace PELTENOR.Core.Features.Documents.Tasks
{
  public sealed class PublishDocumentRunQWMessage : QWMessageHandlerBase<PublishDocumentRunTaskOptions>
  {
    public const string TopicKey = "documentrun.publish";
    public override string Topic => TopicKey;

    protected override void Handle(PublishDocumentRunTaskOptions options)
    {
      var task = new PublishDocumentRunTask(options);
      task.Execute();
    }
  }

}
