/*
 * Handles messages on the current-alarms calculation topic by building a calculation task from
 * each message's options and running it to completion before returning.
 */
using PELTENOR.Core.Infrastructure.Messaging;

namespace PELTENOR.Core.Features.Alarms.Tasks;

public sealed class CalculateCurrentAlarmsQWMessage : QWMessageHandlerBase<CalculateCurrentAlarmsTaskOptions>
{
    public const string TopicKey = "alarms.calculate.current";

    public override string Topic => TopicKey;
    public override bool HandleOnSTAThread => true;

    protected override void Handle(CalculateCurrentAlarmsTaskOptions options)
    {
        // A new task instance is created for every message, so no task object is reused between
        // messages.
        var task = new CalculateCurrentAlarmsTask(options);
        task.Execute();
    }
}
