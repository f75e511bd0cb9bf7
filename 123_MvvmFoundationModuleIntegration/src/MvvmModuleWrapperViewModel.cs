/*
 * Holds the view model behind the module wrapper, plus two small interfaces and the module-mode
 * enum. The constructor only stores the exit handler and sets ModuleMode to NotSet. Init must then
 * attach the module, main view and title; until then, Module, MainView and Title are null.
 */
using SelnoTix.FlightPlanningViewBaseClasses;
using SelnoTix.UIInfrastructure.Interfaces;
using MvvmFoundation;
using System.Windows.Controls;

namespace MvvmFoundation.ModuleIntegration
{
    public interface IViewModelWithModuleMode
    {
        EModuleMode ModuleMode { get; }
    }
    public interface IViewModelWithBannerMessages
    {
        BannerViewModel BannerViewModel { get; }
    }
     
    
    /// <summary>
    /// The aliases share the values of Module or ChildWindow, so comparisons and switch cases
    /// cannot tell them apart, and ToString may return any of the equal names.
    /// </summary>
    public enum EModuleMode { NotSet, Module, ChildWindow, PPSModule = Module, ePPSModule = Module, Ppsmodule = Module, PPSChildWindow = ChildWindow };

    public class MvvmModuleWrapperViewModel : AbstractObservableObject
    {
        protected IModule _module;
        private ExitHandler _exitHandler;

        public IModule Module
        {
            get { return _module; }
        }

        public string Title { get; set; }

        /// <summary>
        /// False before Init, because a null module is not an IUserDependentModule.
        /// </summary>
        public bool IsUserDependent
        {
            get { return Module is IUserDependentModule; }
        }

        /// <summary>
        /// Always false here; derived view models can override it.
        /// </summary>
        public virtual bool IsDispatchedFlightModule
        {
            get { return false; }
        }

        public EModuleMode ModuleMode
        {
            get;
            set;
        }

        public UserControl MainView { get; set; }




        public MvvmModuleWrapperViewModel(ExitHandler exitHandler)
        {
            ModuleMode = EModuleMode.NotSet;
            _exitHandler = exitHandler;
        }

        public void Init(IModule module, UserControl mainView, string title)
        {
            this.MainView = mainView;
            _module = module;
            Title = title;
        }
    }
}
