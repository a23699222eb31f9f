using QW.Logging;
using System;
using System.Collections.Concurrent;
using System.Threading;
using System.Threading.Tasks;

namespace PELTENOR.AgentService
{
    /// <summary>
    /// A dedicated STA thread that executes work items passed to it.
    /// </summary>
    public sealed class STAWorker : IDisposable
    {
        private static readonly QWLogger _logger = new QWLogger(typeof(STAWorker));

        private readonly Thread _thread;
        /// <summary>
        /// Work items run strictly one at a time in the order they were added.
        /// </summary>
        private readonly BlockingCollection<Func<Task>> _queue = new BlockingCollection<Func<Task>>();

        /// <summary>
        /// Initializes a new instance of the <see cref="STAWorker"/> class.
        /// </summary>
        /// <param name="name">Thread name.</param>
        public STAWorker(string name = "COM-STA-Worker")
        {
            _thread = new Thread(Run)
            {
                IsBackground = true,
                Name = name
            };

            // The apartment state must be set before Start; it cannot be changed once the thread
            // is running.
            _thread.SetApartmentState(ApartmentState.STA);
            _thread.Start();
        }

        /// <summary>
        /// Main run loop for the STA thread.
        /// </summary>
        private void Run()
        {
            foreach (var work in _queue.GetConsumingEnumerable())
            {
                try
                {
                    // Execute the work item synchronously
                    work().GetAwaiter().GetResult();
                }
                catch (Exception ex)
                {
                    // A throwing item does not stop the thread; the wrappers already route their
                    // exceptions into the task.
                    _logger.LogError(ex, "[{name}] Error executing work item on STA thread.", nameof(Run));
                }
            }
        }

        /// <summary>
        /// Invokes an action on the STA thread.
        /// </summary>
        /// <param name="action">Action to invoke.</param>
        /// <returns>Task representing the completion of the action.</returns>
        public Task InvokeAsync(Action action)
        {
            if (action == null) throw new ArgumentNullException(nameof(action));

            // Continuations of this task run on the thread pool, not inline on the STA thread, so
            // an awaiting caller never carries on there and ends up in Dispose joining itself.
            var tcs = new TaskCompletionSource<object>(TaskCreationOptions.RunContinuationsAsynchronously);
            _queue.Add(() =>
            {
                try
                {
                    action();
                    tcs.SetResult(null);
                }
                catch (Exception ex)
                {
                    tcs.SetException(ex);
                }
                return Task.CompletedTask;
            });

            return tcs.Task;
        }

        /// <summary>
        /// Invokes a function on the STA thread.
        /// </summary>
        /// <typeparam name="T">Return type of the function.</typeparam>
        /// <param name="func">Function to invoke.</param>
        /// <returns>Task representing the completion of the function.</returns>
        public Task<T> InvokeAsync<T>(Func<T> func)
        {
            if (func == null) throw new ArgumentNullException(nameof(func));

            var tcs = new TaskCompletionSource<T>(TaskCreationOptions.RunContinuationsAsynchronously);
            _queue.Add(() =>
            {
                try
                {
                    var result = func();
                    tcs.SetResult(result);

                }
                catch (Exception ex)
                {
                    tcs.SetException(ex);
                }
                return Task.CompletedTask;
            });

            return tcs.Task;
        }

        /// <summary>
        /// Disposes the STA worker.<br/>
        /// Stops the worker and cleans up resources.<br/>
        /// </summary>
        public void Dispose()
        {
            // No new items are accepted after this; Add throws if called afterwards.
            _queue.CompleteAdding();
            // Join waits for every queued item to finish, so Dispose blocks as long as any handler
            // is still running.
            _thread.Join(); // STA-thread should exit here

            _queue.Dispose();
        }
    }
}
