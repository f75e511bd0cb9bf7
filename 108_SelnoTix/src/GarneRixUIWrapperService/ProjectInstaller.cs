/*
 * Registers the program as a Windows service with the install framework. The RunInstaller
 * attribute lets install tooling find this class, and its constructor adds a process installer and
 * a service installer to Installers.
 */
using System.ServiceProcess;

namespace GarneRixUIWrapperService {
    using System.Configuration.Install;

    /// <summary>
    /// Installer class for the service
    /// </summary>
    [System.ComponentModel.RunInstaller(true)]
    public class ProjectInstaller : Installer {
        private ServiceProcessInstaller process;
        private ServiceInstaller service;

        /// <summary>
        /// Constructor for the service
        /// </summary>
        public ProjectInstaller() {
            process = new ServiceProcessInstaller();
            // LocalSystem is a built-in account, so installing asks for no user name or password.
            process.Account = ServiceAccount.LocalSystem;
            service = new ServiceInstaller();
            service.ServiceName = "GarneRixUIWrapper";
            service.Description = "Let PPS8 call the 32 bit GarneRix UI";
            Installers.Add(process);
            Installers.Add(service);
        }
    }
}
