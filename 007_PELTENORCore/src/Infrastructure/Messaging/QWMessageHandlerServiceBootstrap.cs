using QW.Logging;
using PELTENOR.Shared;
using System;
using System.Diagnostics;
using System.Linq;
using System.ServiceProcess;
using System.Threading;

namespace PELTENOR.Core.Infrastructure.Messaging
{
    /// <summary>
    /// Starts the agent on demand: first the Windows service if installed, else the executable next
    /// to the current process.
    /// </summary>
    public static class QWMessageHandlerServiceBootstrap
    {
        private static readonly QWLogger _logger = new QWLogger(typeof(QWMessageHandlerServiceBootstrap));
        // NOTE: Do NOT append lease name to the names of the below (like the mutex) because the message handler service is written to use its 
        // specific name as identifier in case multiplie instances are created.
        // We need a predictable well known name here since we do not know the name of the running server app instance.
        public const string PingPipeName = @"\\.\pipe\Global\QW.AgentService.Ping"; // yes, raw string with backslashes is correct
        /// <summary>
        /// Readiness is judged by this named mutex existing, not by the pipe name.
        /// </summary>
        public const string StartMutexName = "Global\\QW.AgentService.StartMutex";
        // Use simple names (not full paths) so ServiceController can find them
        public const string ServiceName = "QW.AgentService";
        public const string ServiceExeName = "QW.AgentService.exe";

        /// <summary>
        /// Ensures the Dispatcher process or service is running. Falls back to spawning a console process if the service isn't installed/running.
        /// Returns true if readiness is observed clfientside via WaitNamed pipe or process start is successful.
        /// </summary>
        public static bool TryEnsureAvailable(TimeSpan timeout)
        {
            // Prefer a service if your Dispatcher is installed as one
            var ok = false;
            // Enumerates installed services each call; a missing service skips straight to the
            // process path.
            if (ServiceExists())
                ok = TryEnsureServiceRunning(timeout);

            // If not successful, fall back to spawning QW.AgentService.exe
            if (!ok)
                ok = TryEnsureProcessRunning(timeout);
            return ok;
        }

        private static bool ServiceExists()
        {
            var serviceName = ServiceName;
            if (string.IsNullOrWhiteSpace(serviceName)) return false;
            // Mono has no service manager (GetServices throws NotImplementedException): the agent runs as a program.
            if (Environment.OSVersion.Platform == PlatformID.Unix) return false;
            // Name comparison ignores case.
            return ServiceController.GetServices().Any(s =>
                string.Equals(s.ServiceName, serviceName, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// Running is not enough; it must also show the readiness mutex within the timeout.
        /// </summary>
        private static bool TryEnsureServiceRunning(TimeSpan timeout)
        {
            using (var sc = new ServiceController(ServiceName))
            {
                sc.Refresh();
                if (sc.Status == ServiceControllerStatus.Running)
                    return TryWaitForPing(timeout);

                if (sc.Status == ServiceControllerStatus.Stopped ||
                    sc.Status == ServiceControllerStatus.Paused)
                {
                    // Other states, such as StartPending, are only waited on.
                    sc.Start();
                }
                // A timeout here reports failure so the caller can fall back to the process.
                try
                {
                    sc.WaitForStatus(ServiceControllerStatus.Running, timeout);
                }
                catch (System.ServiceProcess.TimeoutException)
                {
                    return false;
                }
                // Now wait for pipe to warm up (bounded by same timeout)
                return timeout == TimeSpan.Zero || TryWaitForPing(timeout);
            }
        }

        /// <summary>
        /// Readiness is checked first so a second copy is not launched.
        /// </summary>
        private static bool TryEnsureProcessRunning(TimeSpan timeout)
        {
            // If something is already listening, we’re done.
            if (TryPing())
                return true;

            // The agent executable must sit in the same folder as the running process.
            var currentDir = PathUtils.GetDirectoryNameSafe(FileUtils.GetExecutingProcessFilePath());
            var exePath = System.IO.Path.Combine(currentDir, ServiceExeName);

            if (!System.IO.File.Exists(exePath))
                return false;

            try
            {
                var psi = new ProcessStartInfo
                {
                    FileName = exePath,
                    WorkingDirectory = currentDir,
                    UseShellExecute = false,
                    CreateNoWindow = true,
                    Arguments = string.Empty
                };
                // Start and don't wait for exit (infinite loop host)
                using (Process.Start(psi)) { }
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "[{name}] Failed to start QW.AgentService process.", nameof(TryEnsureProcessRunning));
                return false;
            }

            // A zero timeout reports success as soon as the process starts.
            if (timeout == TimeSpan.Zero)
                return true;

            // Wait until the pipe is connectable (or timeout)
            return TryWaitForPing(timeout);
        }

        /// <summary>
        /// True whenever the named mutex exists, including when access to it is denied.
        /// </summary>
        public static bool TryPing()
        {
            try
            {
                using (var mtx = Mutex.OpenExisting(StartMutexName))
                {
                    // If we can open it, the Dispatcher is running
                    return true;
                }
            }
            catch (WaitHandleCannotBeOpenedException)
            {
                // Mono keeps named mutexes inside one process: the agent's lock on the file of that name (011 Program.Main) marks it instead.
                try { using (var f = new System.IO.FileStream(System.IO.Path.Combine(System.IO.Path.GetTempPath(), "QW.AgentService.StartMutex"), System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite, System.IO.FileShare.ReadWrite)) f.Lock(0, 1); }
                catch (System.IO.IOException) { return true; }
                return false; // mutex doesn't exist
            }
            catch (UnauthorizedAccessException)
            {
                // Exists, but ID changed maybe. Treat as running.
                return true;
            }
        }
        /// <summary>
        /// Polls every 300 ms; a zero timeout returns false without polling.
        /// </summary>
        private static bool TryWaitForPing(TimeSpan timeout)
        {
            var sw = Stopwatch.StartNew();
            while (sw.Elapsed < timeout)
            {
                if (TryPing())
                    return true;
                System.Threading.Thread.Sleep(300);
            }
            return false;
        }
    }
}
