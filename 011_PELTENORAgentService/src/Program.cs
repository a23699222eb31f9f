/*
 * Either installs or removes the Windows service, or starts the agent once per machine in console
 * or service mode. The first argument picks the path. A named mutex together with a byte lock on a
 * temp file rejects a second instance. An interactive or Mono process then runs QWAgentWorker
 * under ConsoleHost, and any other process hands a QWAgentService to the service control manager.
 */
using QW.Logging;

using System;
using System.Configuration.Install;
using System.IO;
using System.Reflection;
using System.Threading;

namespace PELTENOR.AgentService
{
    internal class Program
    {
        private static readonly QWLogger _logger = new QWLogger(typeof(Program));

        [STAThread]
        private static void Main(string[] args)
        {
            // Set at process scope before any other work, so code in this process and child
            // processes started from it see the variable.
            Environment.SetEnvironmentVariable("QW_NON_INTERACTIVE", "1", EnvironmentVariableTarget.Process);

            bool forceRun = false;
            if (args.Length > 0)
            {
                // Only the first argument is read, and it is lower-cased, so "/SvcInstall" matches
                // too; an unknown argument falls through to normal startup as if none were given.
                switch (args[0].ToLowerInvariant())
                {
                    case "/svcinstall":
                        _logger.LogInfo("[{name}] Installing service...", nameof(Main));
                        InstallService();
                        return;
                    case "/svcremove":
                        _logger.LogInfo("[{name}] Uninstalling service...", nameof(Main));
                        UninstallService();
                        return;
                    case "/svcrun":
                        _logger.LogInfo("[{name}] Forcing run as a service due to /svcrun argument.", nameof(Main));
                        forceRun = true;
                        break;
                }
            }

            // The mutex is created but not owned: createdNew is true only when no handle of this
            // name existed yet, and the handle stays open until the using block ends.
            using (var singleInstanceMutex = new Mutex(false, @"Global\QW.AgentService.StartMutex", out var createdNew))
            // Mono keeps named mutexes inside one process: a lock on a file of that name marks the running instance machine-wide.
            using (var startLock = new FileStream(Path.Combine(Path.GetTempPath(), "QW.AgentService.StartMutex"), FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite))
            {
                // The file is opened with FileShare.ReadWrite, so a second process can still open
                // it; only locking byte 0 fails for it with IOException, which is treated like an
                // existing mutex. The lock lasts until the stream is disposed.
                try { startLock.Lock(0, 1); } catch (IOException) { createdNew = false; }
                if (!createdNew)
                {
                    _logger.LogWarning("[{name}] Another instance of the QW Agent Service is already running. Exiting.", nameof(Main));

                    Environment.ExitCode = 1056;
                    return;
                }

                // With /svcrun the process always runs as a service. Without it, a start from a
                // desktop session (UserInteractive true) or under Mono goes to console mode, while
                // a start by the service control manager without arguments goes on to
                // ServiceBase.Run.
                if (!forceRun && (Environment.UserInteractive || Type.GetType("Mono.Runtime") != null)) // Mono runs a service only through mono-service, which passes /svcrun
                {
                    RunConsole();
                    return;
                }

                // Blocks until the service stops; the mutex and the file lock are released only
                // after this returns.
                System.ServiceProcess.ServiceBase.Run(new QWAgentService());
            }
        }

        /// <summary>
        /// Runs this assembly's installers, ProjectInstaller among them, for the executable's own
        /// path; a failure is logged and not rethrown, so Main still returns normally.
        /// </summary>
        private static void InstallService()
        {
            try
            {
                var exePath = Assembly.GetExecutingAssembly().Location;
                ManagedInstallerClass.InstallHelper(new[] { exePath });

                _logger.LogInfo("[{name}] Service installed.", nameof(InstallService));
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "[{name}] Install failed.", nameof(InstallService));
            }
        }

        private static void UninstallService()
        {
            try
            {
                var exePath = Assembly.GetExecutingAssembly().Location;
                // The "/u" switch makes InstallHelper run the same installers in uninstall mode.
                ManagedInstallerClass.InstallHelper(new[] { "/u", exePath });

                _logger.LogInfo("[{name}] Service uninstalled.", nameof(UninstallService));
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "[{name}] Uninstall failed.", nameof(UninstallService));
            }
        }

        private static void RunConsole()
        {
            Console.Title = "Quality Window Agent (Console)";

            PrintBanner();
            Console.WriteLine("Press Ctrl+C to stop.");

            _logger.LogInfo("[{name}] Starting in console mode.", nameof(RunConsole));
            _logger.LogInfo("[{name}] Process Architecture: {arch}-bit", nameof(RunConsole), Environment.Is64BitProcess ? "64" : "32");
            _logger.LogInfo("[{name}] Running...", nameof(RunConsole));

            var worker = new QWAgentWorker();
            // Blocks until the worker's StartAsync finishes after cancellation; the exit code that
            // ConsoleHost.Run returns is discarded.
            ConsoleHost.Run(worker.StartAsync);

            _logger.LogInfo("[{name}] Stopped", nameof(RunConsole));
        }

        /// <summary>
        /// Writes fixed text art in cyan, then restores the console's default colors.
        /// </summary>
        private static void PrintBanner()
        {
            Console.ForegroundColor = ConsoleColor.Cyan;
            Console.WriteLine(@"  ______      __    __       ___       __       __  .___________.____    ____");
            Console.WriteLine(@" /  __  \    |  |  |  |     /   \     |  |     |  | |           |\   \  /   /");
            Console.WriteLine(@"|  |  |  |   |  |  |  |    /  ^  \    |  |     |  | `---|  |----` \   \/   / ");
            Console.WriteLine(@"|  |  |  |   |  |  |  |   /  /_\  \   |  |     |  |     |  |       \_    _/  ");
            Console.WriteLine(@"|  `--'  '--.|  `--'  |  /  _____  \  |  `----.|  |     |  |         |  |    ");
            Console.WriteLine(@" \_____\_____\\______/  /__/     \__\ |_______||__|     |__|         |__|    ");
            Console.WriteLine(@"                                                                             ");
            Console.WriteLine(@"____    __    ____  __  .__   __.  _______   ______   ____    __    ____     ");
            Console.WriteLine(@"\   \  /  \  /   / |  | |  \ |  | |       \ /  __  \  \   \  /  \  /   /     ");
            Console.WriteLine(@" \   \/    \/   /  |  | |   \|  | |  .--.  |  |  |  |  \   \/    \/   /      ");
            Console.WriteLine(@"  \            /   |  | |  . `  | |  |  |  |  |  |  |   \            /       ");
            Console.WriteLine(@"   \    /\    /    |  | |  |\   | |  '--'  |  `--'  |    \    /\    /        ");
            Console.WriteLine(@"    \__/  \__/     |__| |__| \__| |_______/ \______/      \__/  \__/         ");
            Console.WriteLine(@"                                                                             ");
            Console.WriteLine(@"     ___       _______  _______ .__   __. .___________.                      ");
            Console.WriteLine(@"    /   \     /  _____||   ____||  \ |  | |           |                      ");
            Console.WriteLine(@"   /  ^  \   |  |  __  |  |__   |   \|  | `---|  |----`                      ");
            Console.WriteLine(@"  /  /_\  \  |  | |_ | |   __|  |  . `  |     |  |                           ");
            Console.WriteLine(@" /  _____  \ |  |__| | |  |____ |  |\   |     |  |                           ");
            Console.WriteLine(@"/__/     \__\ \______| |_______||__| \__|     |__|                           ");
            Console.ResetColor();
        }
    }
}
