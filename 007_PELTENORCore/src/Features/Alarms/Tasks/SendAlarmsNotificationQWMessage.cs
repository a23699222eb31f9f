using PELTENOR.Core.Infrastructure.Messaging;

namespace PELTENOR.Core.Features.Alarms.Tasks
{
  /// <summary>
  /// The Topic override makes these options go to the message handler with the same key.
  /// </summary>
  public sealed class SendAlarmsNotificationTaskOptions : QWMessageTaskOptionsBase
  {
    public override string Topic => SendAlarmsNotificationQWMessage.TopicKey;

    /// <summary>
    ///   The QWP desktop project file path.
    /// </summary>
    public string ApplicationFilePath { get; set; }

    /// <summary>
    /// An optional source identifier for the notification.
    /// </summary>
    public string Source { get; set; }

    /// <summary>
    /// Whether to send notifications for all views, regular rules don't require alarm acknowledgement or didn't have a different notification template set.
    /// </summary>
    public bool NotifyOnAllViews { get; set; }
  }

  public sealed class SendAlarmsNotificationQWMessage :
    QWMessageHandlerBase<SendAlarmsNotificationTaskOptions>
  {
    /// <summary>
    /// This key must match the options' Topic so that queued messages reach this handler.
    /// </summary>
    public const string TopicKey = "alarms.sendnotifications";

    public override string Topic => TopicKey;

    protected override void Handle(SendAlarmsNotificationTaskOptions options)
    {
      var task = new SendAlarmsNotificationTask(options);
      task.Execute();
    }
  }
}
