/*
 * Startup contract: separate initialization steps, Run to show the application, and access to its
 * main window.
 */
using System.Windows;

namespace SelnoTix.UIInfrastructure.Interfaces
{
    public interface IBootstrapper
    {
        void InitializeModuleContainer();
        void InitializeUnityContainer();
        void InitializeAsyncLoad();
        void InitializeWebServiceFactories();
        void Run();
        Window MainWindow { get; set; }
    }
}
