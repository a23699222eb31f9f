/*
 * Handles queued messages on the alarms invalid-trigger cleanup topic by building a
 * CleanupInvalidAlarmTriggersTask from the message options and running it; Execute finishes its
 * work before returning, so nothing is left pending.
 */
using PELTENOR.Core.Infrastructure.Messaging;

namespace PELTENOR.Core.Features.Alarms.Tasks
{
    public sealed class CleanupInvalidAlarmTriggersQWMessage : QWMessageHandlerBase<CleanupInvalidAlarmTriggersTaskOptions>
    {
        public const string TopicKey = "alarms.cleanup.invalidtriggers";
        public override string Topic => TopicKey;
        public override bool HandleOnSTAThread => true;
        protected override void Handle(CleanupInvalidAlarmTriggersTaskOptions options)
        {
            var task = new CleanupInvalidAlarmTriggersTask(options);
            task.Execute();            
        }
    }
}
