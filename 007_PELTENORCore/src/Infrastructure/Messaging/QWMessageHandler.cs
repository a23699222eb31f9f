using QW.Logging;
using System;
using System.Text.Json;

namespace PELTENOR.Core.Infrastructure.Messaging
{
    // The core interface
    public interface IQWMessageHandler
    {
        string Topic { get; }   // Message type this handler processes
        bool TryLoad(int messageId, string topic, string payload);
        bool TryHandle(); // returns false if exception occurred
        bool IsMessageLoaded { get; }
        string LastErrorMessage { get; }
        bool HandleOnSTAThread { get; } // If true, the message handler must be executed on an STA thread
    }

    /// <summary>
    /// Deserializes the payload into TOptions and runs Handle, turning every exception into a false
    /// result and LastErrorMessage.
    /// </summary>
    public abstract class QWMessageHandlerBase<TOptions> : IQWMessageHandler
    where TOptions : class, IQWMessageTaskOptions
    {
        private readonly QWLogger _logger;
        protected QWLogger Logger => _logger;

        protected QWMessageHandlerBase()
        {
            _logger = new QWLogger(GetType());
        }

        public abstract string Topic { get; }

        // Expose the typed options if you want to access them elsewhere
        protected TOptions Options => _options;
        private TOptions _options;
        /// <summary>
        /// Cleared at each load, set on any load or handle failure.
        /// </summary>
        public string LastErrorMessage { get; protected set; } = null;
        public bool IsMessageLoaded => _isLoaded;
        public virtual bool HandleOnSTAThread => false;
        private bool _isLoaded = false;

        /// <summary>
        /// Called by the dispatcher to give us the raw message.
        /// Must never throw outwards.
        /// </summary>
        public bool TryLoad(int messageId, string topic, string payload)
        {
            // Reset first so a failed load never leaves the previous message marked loaded.
            _isLoaded = false; // Reset load state
            // Topic match ignores case; a mismatch returns false without touching
            // LastErrorMessage.
            if (!string.Equals(topic, Topic, StringComparison.OrdinalIgnoreCase))
                return false;

            try
            {
                LastErrorMessage = null;
                // Strong-typed, no cast needed:
                _options = JsonSerializer.Deserialize<TOptions>(
                        payload,
                        new JsonSerializerOptions
                        {
                            WriteIndented = false
                        });

                // A payload of JSON null deserializes to null without throwing, so it is checked
                // here.
                if (_options == null)
                {
                    LastErrorMessage = $"Payload deserialized to null for message with topic '{topic}' and id '{messageId}'.";
                    Logger.LogError("[{name}] {error}", nameof(TryLoad), LastErrorMessage);
                    return false;
                }
                // Row id is copied in because MessageId is not in the payload.
                _options.MessageId = messageId;

                _isLoaded = true;
                return true;
            }
            catch (Exception ex)
            {
                LastErrorMessage = $"Failed to deserialize payload for message with topic '{topic}' and id '{messageId}'. Exception: {ex.Message}";
                Logger.LogError(
                    ex,
                    "[{name}] {error}",
                    nameof(TryLoad),
                    LastErrorMessage);
                return false;
            }
        }

        /// <summary>
        /// Actual business logic (implemented per handler intrnally).
        /// Throwing marks the message as failed.
        /// </summary>
        protected abstract void Handle(TOptions options);

        public bool TryHandle()
        {
            // Handle never runs without a successful load.
            if (!_isLoaded)
                return false;

            try
            {
                Handle(_options);
                return true;
            }
            catch (Exception ex)
            {
                // Options is null-checked because it may be unset when Handle throws.
                LastErrorMessage = $"Error handling message with topic '{Topic}' and id '{_options?.MessageId}'. Exception: {ex.Message}";
                Logger.LogError(
                    ex,
                    "[{name}] {error}",
                    nameof(TryHandle),
                    LastErrorMessage);
                return false;
            }
        }
    }
}
