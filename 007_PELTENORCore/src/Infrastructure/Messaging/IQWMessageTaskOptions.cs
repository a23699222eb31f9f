/*
 * Options for a message-driven task: a read-only topic and a settable message id.
 */
namespace PELTENOR.Core.Infrastructure.Messaging
{
    public interface IQWMessageTaskOptions
    {
        string Topic { get; }
        int MessageId { get; set; }
    }

}
