/*
 * Runs a worker delegate on the calling thread and turns Ctrl+C, process exit and Windows console
 * close, logoff and shutdown signals into cancellation of one shared CancellationTokenSource. The
 * finally block signals _stopped, which lets the ProcessExit handler wait up to five seconds for
 * the run to finish before the process ends.
 */
using System;
using System.Runtime.InteropServices;
using System.Threading;
using System.Threading.Tasks;

namespace PELTENOR.AgentService
{
    internal static class ConsoleHost
    {
        private static CancellationTokenSource _cts;
        private static readonly ManualResetEventSlim _stopped = new ManualResetEventSlim(false);

        /// <summary>
        /// Returns 0 when runAsync completes or ends with OperationCanceledException; any other
        /// exception propagates after cleanup.
        /// </summary>
        public static int Run(Func<CancellationTokenSource, Task> runAsync)
        {
            _cts = new CancellationTokenSource();

            // Ctrl+C
            Console.CancelKeyPress += (s, e) =>
            {
                e.Cancel = true; // voorkom directe terminate
                _cts.Cancel();
            };

            // Clean process exit
            AppDomain.CurrentDomain.ProcessExit += (s, e) =>
            {
                // Zelfde shutdown sequence
                if (_cts != null)
                {
                    _cts.Cancel();
                    _stopped.Wait(TimeSpan.FromSeconds(5));
                }
            };

            // Windows console control handler (close, logoff, shutdown)
            SetConsoleCtrlHandler(_ctrlHandler, true);

            try
            {
                runAsync(_cts).GetAwaiter().GetResult();
                return 0;
            }
            catch (OperationCanceledException)
            {
                return 0;
            }
            finally
            {
                // Set before the handler is removed, so a ProcessExit handler blocked in Wait is
                // released as soon as the run ends.
                _stopped.Set();
                SetConsoleCtrlHandler(_ctrlHandler, false);
                _cts?.Dispose();
                _cts = null;
            }
        }

        #region Win32 ConsoleCtrlHandler
        private delegate bool ConsoleCtrlDelegate(CtrlType ctrlType);

        [DllImport("Kernel32")]
        private static extern bool SetConsoleCtrlHandler(ConsoleCtrlDelegate handler, bool add);

        /// <summary>
        /// Kept in a static field so the delegate stays reachable while Kernel32 holds the
        /// callback, and so the same instance can be passed again to remove it.
        /// </summary>
        private static readonly ConsoleCtrlDelegate _ctrlHandler = OnConsoleControl;

        private static bool OnConsoleControl(CtrlType type)
        {
            _cts?.Cancel();
            return true; // verhinder default terminate
        }

        private enum CtrlType
        {
            CtrlC = 0,
            CtrlBreak = 1,
            Close = 2,
            Logoff = 5,
            Shutdown = 6
        }
        #endregion
    }
}
