using Microsoft.Extensions.DependencyInjection;

using PELTENOR.Core.Infrastructure.Messaging;
using QW.Logging;

using Scrutor;

using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;

using ServiceProvider = Microsoft.Extensions.DependencyInjection.ServiceProvider;

namespace PELTENOR.AgentService
{
    /// <summary>
    /// Worker that fetches messages from the queue and processes them.
    /// </summary>
    public sealed class QWAgentWorker
    {
        private static readonly QWLogger _logger = new QWLogger(typeof(QWAgentWorker));

        private int _started = 0;
        private readonly QWMessageQueue _queue;
        private STAWorker _staWorker;
        private ServiceProvider _serviceProvider;

        /// <summary>
        /// Constructor
        /// </summary>
        public QWAgentWorker()
        {
            _queue = new QWMessageQueue();
        }

        /// <summary>
        /// Handles startup tasks for the worker.
        /// </summary>
        private void OnStartup()
        {
            // Requests a cache flush on each start, so stale cache from a previous run is not
            // used.
            FlushCacheCommand.CreateFlushCacheRequest();
        }

        #region StartAsync

        /// <summary>
        /// Starts the worker<br/>
        /// Initializes the worker, command file monitor and begins processing messages from the queue.<br/>
        /// </summary>
        /// <param name="tokenSource">cancellation token source</param>
        public async Task StartAsync(CancellationTokenSource tokenSource)
        {
            // A second call returns at once without waiting on the first run, so callers cannot
            // rely on it to await completion.
            if (Interlocked.Exchange(ref _started, 1) == 1) // Prevent multiple starts, only one instance of this worker should run, so if already started
            {
                return; // already started
            }

            // The monitor is created before the service provider, so a shutdown file can cancel
            // even during startup. It is disposed last, after the loop has ended.
            using (var commandFileMonitor = new CommandFileMonitor(command => HandleCommand(command, tokenSource)))
            {
                try
                {
                    commandFileMonitor.Start();
                    OnStartup();

                    // Handlers are transient, so each GetServices call yields fresh instances;
                    // loaded message state from TryLoad never carries over between messages.
                    using (_serviceProvider = new ServiceCollection()
                        .Scan(scan => scan
                            // Use the assembly of the message queue
                            .FromAssemblies(typeof(QWMessageQueue).Assembly)
                            // Register all non-abstract classes assignable to IQWMessageHandler
                            .AddClasses(c => c.AssignableTo<IQWMessageHandler>())
                            // Project their implemented interfaces to themselves
                            .AsImplementedInterfaces()
                            // Lifetime: Transient (re-creates instances for each resolve)
                            .WithTransientLifetime()
                        )
                        .BuildServiceProvider())
                    {
                        _logger.LogInfo("[{name}] Initializing worker...", nameof(StartAsync));

                        // The STA thread lives only as long as the loop; disposing it waits for
                        // queued work items to drain.
                        using (_staWorker = new STAWorker("COM-STA-Worker"))
                        {
                            await RunLoopAsync(tokenSource.Token).ConfigureAwait(false);
                        }
                    }
                }
                finally
                {
                    _logger.LogInfo("[{name}] Worker shut down.", nameof(StartAsync));
                }
            }
        }

        /// <summary>
        /// Handles a command received from the command file monitor.
        /// </summary>
        /// <param name="command">Received command</param>
        /// <param name="tokenSource">cancellation token source</param>
        private void HandleCommand(WorkerCommands command, CancellationTokenSource tokenSource)
        {
            switch (command)
            {
                case WorkerCommands.Shutdown:
                    _logger.LogInfo("[{name}] Shutdown command received, stopping worker...", nameof(HandleCommand));
                    // Cancels the same source the host owns, so a command file ends the run
                    // exactly as Ctrl+C or a service stop would.
                    tokenSource.Cancel();
                    break;
                case WorkerCommands.FlushCache:
                    _logger.LogInfo("[{name}] Flush cache command received, clearing cache...", nameof(HandleCommand));
                    var flushCacheCommand = new FlushCacheCommand();
                    flushCacheCommand.Execute();
                    break;
                default:
                    _logger.LogWarning("[{name}] Unknown command received: {command}", nameof(HandleCommand), command);
                    break;
            }
        }

        /// <summary>
        /// Scan the handler services and get the topics (distinct)
        /// </summary>
        /// <returns></returns>
        private string[] GetTopicsWithMessageHandlers()
        {
            var topics = new List<string>();

            // Builds a throwaway instance of every handler just to read its topic; the list is
            // computed once, so topics only change on restart.
            foreach (var handler in _serviceProvider.GetServices<IQWMessageHandler>())
            {
                topics.Add(handler.Topic);
            }

            // Several handlers may share a topic; Distinct ensures each topic is dequeued once per
            // pass.
            return topics
                .Distinct()
                .ToArray();
        }

        /// <summary>
        /// Get the message handlers that should handle the current message
        /// </summary>
        /// <param name="messageId">current message id</param>
        /// <param name="topic">current topic</param>
        /// <param name="payload">current payload</param>
        /// <returns></returns>
        private IEnumerable<IQWMessageHandler> GetMessageHandlersForTopic(int messageId, string topic, string payload)
        {
            var matchingHandlers = new List<IQWMessageHandler>();

            foreach (var handler in _serviceProvider.GetServices<IQWMessageHandler>())
            {
                // TryLoad both filters and loads the message, so each returned handler holds this
                // message's state.
                if (handler.TryLoad(messageId, topic, payload))
                {
                    matchingHandlers.Add(handler);
                }
            }

            return matchingHandlers;
        }

        #endregion

        #region Start Process Messages

        /// <summary>
        /// Main processing loop
        /// </summary>
        /// <param name="token">Cancellation Token</param>
        private async Task RunLoopAsync(CancellationToken token)
        {
            var backoff = TimeSpan.FromMilliseconds(100); // Base backoff delay
            var maxBackoff = TimeSpan.FromSeconds(5); // Maximum backoff delay
            // A message stays invisible to other consumers for 2 minutes after dequeue; longer
            // handling can let it be redelivered.
            var lease = TimeSpan.FromMinutes(2);

            var renewSweep = TimeSpan.FromSeconds(30);
            // Expired leases are swept at most every 30 seconds, in the loop, not by a timer.
            var nextRenew = DateTime.UtcNow + renewSweep;

            var interestedTopics = GetTopicsWithMessageHandlers();

            while (!token.IsCancellationRequested) // Keep processing until cancellation is requested
            {
                var processedAny = false; // Flag to check if any message was processed in this iteration

                // One message per topic per pass, so a busy topic cannot starve the others.
                foreach (var topic in interestedTopics)
                {
                    if (token.IsCancellationRequested)
                    {
                        break; // Exit if cancellation is requested
                    }

                    // Try to dequeue a message for this handler
                    var message = _queue.Dequeue(topic, lease);
                    if (message == null)
                    {
                        continue;
                    }

                    processedAny = true;
                    try
                    {
                        _logger.LogInfo("[{name}] Processing message {messageId} on topic {messageTopic}",
                            nameof(RunLoopAsync),
                            message.Value.Id,
                            topic);

                        var handlers = GetMessageHandlersForTopic((int)message.Value.Id, topic, message.Value.JsonPayload);
                        // Dead-lettering counts as handled: Complete below still runs for this
                        // message.
                        if (!handlers.Any())
                        {
                            _queue.SendToDeadLetterQueue(message.Value.Id, "No handlers found for topic. Check error logs for any unexpected errors.");
                        }
                        else
                        {
                            foreach (var handler in handlers)
                            {
                                // A handler that was not loaded or does not need STA runs inline
                                // on this thread.
                                if (!await TryHandleOnSTAThreadAsync(handler, token).ConfigureAwait(false))
                                {
                                    await HandleMessageAsync(handler, token)
                                        .ConfigureAwait(false);
                                }
                            }
                        }

                        _logger.LogInfo("[{name}] Done processing message", nameof(RunLoopAsync));

                        // Mark the message as completed
                        _queue.Complete(message.Value.Id);
                    }
                    catch (OperationCanceledException oce)
                    {
                        _logger.LogWarning("[{name}] Operation canceled, requeuing message.", nameof(RunLoopAsync));

                        // If the operation was canceled, requeue the message
                        _queue.Abandon(message.Value.Id, TimeSpan.FromSeconds(1), oce.Message);

                        // Rethrown to end the loop and the worker; other errors only abandon and
                        // continue.
                        throw;
                    }
                    catch (Exception ex)
                    {
                        _logger.LogError(ex, "[{name}] Error processing message, requeuing.", nameof(RunLoopAsync));

                        // If an exception occurred, requeue the message with a delay
                        _queue.Abandon(message.Value.Id, TimeSpan.FromSeconds(30), ex.Message);
                    }
                }

                if (DateTime.UtcNow >= nextRenew)
                {
                    _queue.RenewVisibilityOfExpiredLeases();
                    nextRenew = DateTime.UtcNow + renewSweep;
                }

                // Backoff only sleeps on a pass with no messages on any topic. Idle delays go 100,
                // 200, 400 ms and so on up to a cap of 5000 ms.
                if (!processedAny)
                {
                    try
                    {
                        await Task.Delay(backoff, token)
                            .ConfigureAwait(false);
                    }
                    catch (OperationCanceledException)
                    {
                        // Cancellation during the idle wait ends the loop quietly rather than
                        // faulting the worker.
                        break;
                    }

                    // Exponentially increase the backoff delay
                    var newBackoffMs = Math.Min(backoff.TotalMilliseconds * 2, maxBackoff.TotalMilliseconds);
                    backoff = TimeSpan.FromMilliseconds(newBackoffMs);
                }
                else
                {
                    backoff = TimeSpan.FromMilliseconds(100); // Reset backoff if messages are being processed
                }
            }
        }
        
        /// <summary>
        /// Executes the message handler on the STA thread if required.<br/>
        /// Returns true if the handler was executed (and success or failed), false if the handler was not executed (i.e. message empty, handler not applicable).<br/>
        /// </summary>
        /// <param name="handler">Message handler</param>
        /// <param name="token">Cancellation token</param>
        /// <returns>True if the handler was executed, false if the handler was not executed</returns>
        private async Task<bool> TryHandleOnSTAThreadAsync(IQWMessageHandler handler, CancellationToken token)
        {
            if (!handler.IsMessageLoaded)
            {
                return false;
            }

            if (!handler.HandleOnSTAThread)
            {
                return false;
            }

            // Awaiting carries exceptions from the STA thread back here, so a failed handler
            // reaches the abandon path in the loop.
            await _staWorker.InvokeAsync(() =>
            {
                if (token.IsCancellationRequested)
                {
                    // A cancelled STA item throws, so the loop requeues the message instead of
                    // completing it.
                    token.ThrowIfCancellationRequested();
                }

                _logger.LogInfo("[{name}] Handling message on STA thread...", nameof(TryHandleOnSTAThreadAsync));
                if (!handler.TryHandle())
                {
                    _logger.LogWarning("[{name}] Handler reported failure on STA thread. '{error}'",
                        nameof(TryHandleOnSTAThreadAsync),
                        handler.LastErrorMessage);

                    throw new InvalidOperationException($"Message handler failed to process message on STA thread. '{handler.LastErrorMessage}'");
                }
            })
            .ConfigureAwait(false);

            return true;
        }

        /// <summary>
        /// Dispatches the message to the appropriate handler method.<br/>
        /// If TryHandle returns false an InvalidOperationException is thrown.<br/>
        /// </summary>
        /// <param name="handler">Message handler</param>
        /// <param name="token">Cancellation token</param>
        /// <returns>Task</returns>
        private Task HandleMessageAsync(IQWMessageHandler handler, CancellationToken token)
        {
            // On cancellation this throws, so the caller requeues the message.
            token.ThrowIfCancellationRequested();
            if (!handler.IsMessageLoaded)
            {
                return Task.CompletedTask;
            }

            if (!handler.TryHandle())
            {
                _logger.LogWarning("[{name}] Handler reported failure. '{error}'",
                        nameof(HandleMessageAsync),
                        handler.LastErrorMessage);

                throw new InvalidOperationException($"Message handler failed to process message. '{handler.LastErrorMessage}'");
            }

            return Task.CompletedTask;
        }

        #endregion
    }
}
