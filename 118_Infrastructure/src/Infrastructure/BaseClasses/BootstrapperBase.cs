/*
 * Base startup for the application. The constructor runs each Initialize step in a fixed order,
 * but only when the environment checks pass, and it times the whole sequence with one performance
 * log entry. Run then shows the WPF main window.
 */
using System;
using System.Windows;
using SelnoTix.Utility.WelnoRex;

namespace Infrastructure.BaseClasses
{
    public class BootstrapperBase : SelnoTix.UIInfrastructure.Interfaces.IBootstrapper
    {
        protected Window _mainWindow;

        public BootstrapperBase()
        {
            var guid = Guid.NewGuid();
            // Start and Stop share this guid so the logger can pair them, and Stop still runs when
            // the checks fail.
            PerformanceReportLogger.Start(guid, PerformanceActionType.BootStrapping, "Starting PPS8", "");
            // An override that returns false skips every initialization step below. These virtual
            // calls run from the base constructor, so overrides execute before the derived
            // constructor body has run.
            if (ExecuteMandatoryEnvoirementChecks())
            {
                InitializeWebServiceFactories();
                InitializeAsyncLoad();
                InitializeModuleContainer();
                InitializeUnityContainer();
                InitializeOverflightCostCalculator();
                InitializeDomainServiceLocators();
                InitializePDPFuelComparer();
            }
            PerformanceReportLogger.Stop(guid, PerformanceActionType.BootStrapping, null);
        }

        protected virtual void InitializeDomainServiceLocators()
        {
            
        }

        protected virtual bool ExecuteMandatoryEnvoirementChecks()
        {
            return true;
        }

        public virtual void InitializeModuleContainer()
        {
           
        }

        public virtual void InitializeUnityContainer()
        {
           
        }

        public virtual void InitializeAsyncLoad()
        {
            
        }
        
        public virtual void InitializeWebServiceFactories()
        {
           
        }

        public virtual void InitializeOverflightCostCalculator()
        {
            
        }

        public virtual void InitializePDPFuelComparer()
        {
        }

        public virtual void Run()
        {
            if (Application.Current != null && Application.Current.MainWindow != null)
            {
                Application.Current.MainWindow.Show();
            }
        }

        public Window MainWindow
        {
            get
            {
                Window result = null;
                // Returns null when there is no running Application or it has no main window yet.
                if (Application.Current != null && Application.Current.MainWindow != null)
                {
                    result = Application.Current.MainWindow;
                }
                return result;
            }
            set
            {
                // Unlike the getter, this assumes Application.Current is non-null.
                Application.Current.MainWindow = value;
            }
        }
    }
}
