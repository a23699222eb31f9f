using QW.Logging;

using System;
using System.Threading;
using System.Threading.Tasks;

namespace PELTENOR.AgentService
{
    /// <summary>
    /// Windows Service<br/>
    /// - OnStart: start worker-task (non-blocking)<br/>
    /// - OnStop/OnShutdown: request cancel and wait for graceful shutdown<br/>
    /// </summary>
    public sealed class QWAgentService : System.ServiceProcess.ServiceBase
    {
        private static readonly QWLogger _logger = new QWLogger(typeof(QWAgentService));

        private CancellationTokenSource _cts;
        private Task _runTask;
        private QWAgentWorker _worker;
        /// <summary>
        /// 0 = running, 1 = stop requested by the service control manager; read across threads with
        /// Interlocked.
        /// </summary>
        private int _isStopping = 0;

        /// <summary>
        /// Windows Service constructor
        /// </summary>
        public QWAgentService()
        {
            ServiceName = "QW.AgentService";
            CanStop = true;
            CanShutdown = true;
            CanPauseAndContinue = false;
            AutoLog = true;
        }

        /// <summary>
        /// Called when the service is starting<br/>
        /// </summary>
        /// <param name="args">argements</param>
        protected override void OnStart(string[] args)
        {
            _logger.LogInfo("[{name}] Service starting...", nameof(OnStart));

            _cts = new CancellationTokenSource();
            _worker = new QWAgentWorker();
            // Run on the thread pool so OnStart returns quickly; the control manager expects start
            // to complete promptly.
            _runTask = Task
                .Run(() => _worker.StartAsync(_cts));

            // If the worker ends on its own, for example through a shutdown command file or a
            // fault, the service stops itself instead of running with no worker.
            _runTask.ContinueWith(t =>
            {
                // Compare-exchange with 1/1 is an atomic read that never changes the value.
                if (Interlocked.CompareExchange(ref _isStopping, 1, 1) == 1)
                {
                    return; // True = OnStop / OnShutdown Initiated the stop
                }

                try
                {
                    // No OnStop / OnShutdown is started, so we can safely stop the service.
                    Stop();
                }
                catch (Exception ex)
                {
                    _logger.LogError(ex, "[{name}] Error while self-stopping service.", nameof(OnStart));
                }
            }, TaskScheduler.Default);
        }

        /// <summary>
        /// Called when the service is shutting down due to system shutdown / reboot.<br/>
        /// We want to stop the worker gracefully.<br/>
        /// </summary>
        protected override void OnShutdown()
        {
            _logger.LogInfo("[{name}] Service shutting down...", nameof(OnShutdown));
            OnStop();
        }

        /// <summary>
        /// Graceful shutdown: cancel worker loop and wait for the task to complete within service timeout (default 30 seconds).<br/>
        /// Handles both the 'Server shutting down' (CanShutdown + OnShutdown) and 'Service stopping' (CanStop + OnStop).<br/>
        /// </summary>
        protected override void OnStop()
        {
            // Set before cancelling so the continuation in OnStart does not call Stop again from
            // inside a stop.
            Interlocked.Exchange(ref _isStopping, 1);

            _logger.LogInfo("[{name}] Service stopping...", nameof(OnStop));
            try
            {
                _cts?.Cancel();
                // A timeout is not reported; the stop continues even if the worker is still
                // running.
                _runTask?.Wait(TimeSpan.FromSeconds(30)); // Windows Service default timeout
            }
            catch (AggregateException ae)
            {
                _logger.LogError(ae, "[{name}] Error while waiting for service task to complete during stop.", nameof(OnStop));
            }
            finally
            {
                _cts?.Dispose();
                _cts = null;
            }
        }
    }
}
