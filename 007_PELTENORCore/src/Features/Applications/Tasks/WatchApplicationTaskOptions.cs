/*
 * Options carrying the application file path; Topic matches WatchApplicationQWMessage.TopicKey.
 */
using PELTENOR.Core.Infrastructure.Messaging;

namespace PELTENOR.Core.Features.Applications.Tasks
{
  public sealed class WatchApplicationTaskOptions : QWMessageTaskOptionsBase
  {
    public override string Topic => "application.watch";

    public string? ApplicationFilePath
    {
      get;
      set;
    }
  }
}
