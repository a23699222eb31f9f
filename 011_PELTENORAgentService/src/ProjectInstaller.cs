/*
 * Registers the agent as an automatically started Windows service running under LocalSystem when
 * the installer utility processes this assembly.
 */
using System.ComponentModel;
using System.Configuration.Install;
using System.ServiceProcess;

namespace PELTENOR.AgentService
{
    [RunInstaller(true)]
    public sealed class ProjectInstaller : Installer
    {
        public ProjectInstaller()
        {
            var processInstaller = new ServiceProcessInstaller
            {
                Account = ServiceAccount.LocalSystem
            };

            // ServiceName matches the name QWAgentService assigns itself, which ties this
            // registration to the running ServiceBase.
            var serviceInstaller = new ServiceInstaller
            {
                ServiceName = "QW.AgentService",
                DisplayName = "Quality Window Agent Service",
                StartType = ServiceStartMode.Automatic
            };

            Installers.Add(processInstaller);
            Installers.Add(serviceInstaller);
        }
    }
}
