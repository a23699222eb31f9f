/*
 * Options contract for a queued message payload: a topic, plus a message id that JSON
 * serialization skips.
 */
using System.Text.Json.Serialization;

namespace PELTENOR.Core.Infrastructure.Messaging
{
    public interface IQWMessageTaskOptions
    {
        string Topic { get; }
        int MessageId { get; set; }
    }
    public abstract class QWMessageTaskOptionsBase : IQWMessageTaskOptions
    {
        public abstract string Topic { get; }
        [JsonIgnore]
        public int MessageId { get; set; }
    }
}
