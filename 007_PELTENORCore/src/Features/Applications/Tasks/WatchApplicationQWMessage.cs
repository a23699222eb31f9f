/*
 * Handles "application.watch" messages: each received options object becomes a
 * WatchApplicationTask that is executed at once.
 */
using PELTENOR.Core.Infrastructure.Messaging;

namespace PELTENOR.Core.Features.Applications.Tasks
{
  public sealed class WatchApplicationQWMessage : QWMessageHandlerBase<WatchApplicationTaskOptions>
  {
    public const string TopicKey = "application.watch";

    public override string Topic => TopicKey;

    protected override void Handle(WatchApplicationTaskOptions options)
    {
      var task = new WatchApplicationTask(options);
      task.Execute();
    }
  }
}
