/*
 * Contract for a topic-bound message handler: load a message by id, topic and payload, handle it,
 * and expose the last error.
 */
namespace PELTENOR.Core.Infrastructure.Messaging
{
    public interface IQWMessageHandler
    {
        string Topic { get; }
        bool IsMessageLoaded { get; }
        bool HandleOnSTAThread { get; }
        string LastErrorMessage { get; }
        bool TryHandle();
        bool TryLoad(int messageId, string topic, string payload);
    }
}
