/*
 * Registers the module's main view, view models, data access and data template services in the
 * inherited container, then verifies it, all inside the constructor. Later, the host picks one of
 * two entry points. Each sets ModuleMode on the wrapper view model and on the aircraft
 * configuration view model, then builds the main view and hands it to the wrapper. Building the
 * main view runs in a fixed order: late binding, a fresh banner messenger, the view model
 * collection, data templates, and finally the initial view model. The aircraft configuration view
 * model is a singleton, so the mode set at an entry point lands on the same instance that goes
 * into the collection.
 */
using AircraftConfiguration.DataAccess;
using AircraftConfiguration.ViewModels;
using SelnoTix.UIInfrastructure.Interfaces;
using ASInterfaces.UserInterfaces;
using MvvmFoundation;
using MvvmFoundation.ModuleIntegration;
using MvvmFoundation.ModuleIntegration.InterModuleCommunicationHandling;
using System;
using System.Windows.Controls;

namespace AircraftConfiguration
{
    internal class DependencyInjector : AbstractModuleDependencyInjector
    {
        #region Constructors
        /// <summary>
        /// Registration and verification happen here, so the container is complete before any
        /// Initialize method resolves from it.
        /// </summary>
        public DependencyInjector(IModule module, IUser user) : base(module, user)
        {
            PerformInjections();
            VerifyContainer();
        }
        #endregion

        #region Injections
        public override void PerformInjections()
        {
            // Each type here is a singleton, so every GetInstance call on this container returns
            // the same object for it.
            _container.Register<MainView>(SimpleInjector.Lifestyle.Singleton);
            _container.Register<IMainViewModel, ViewModels.MainViewModel>(SimpleInjector.Lifestyle.Singleton);
            _container.Register<ExitHandler>(SimpleInjector.Lifestyle.Singleton);
            _container.Register<ViewModelCollection>(SimpleInjector.Lifestyle.Singleton);
            _container.Register<DataTemplateManager>(SimpleInjector.Lifestyle.Singleton);
            _container.Register<IDataAccessManager, DataAccessManager>(SimpleInjector.Lifestyle.Singleton);
            _container.Register<IDataProvider, DataProvider>(SimpleInjector.Lifestyle.Singleton);
            _container.Register<AircraftConfiguration.ViewModels.AircraftConfigurationViewModel>(SimpleInjector.Lifestyle.Singleton);
        }

        public override void VerifyContainer()
        {
            // Builds every registration once and throws if any of them cannot be constructed, so a
            // broken registration fails at module creation rather than on first use.
            _container.Verify();
        }

        /// <summary>
        /// Empty, though InitializeMainView still calls it as its first step.
        /// </summary>
        public override void PerformLateBinding()
        {
        }

        public override void PopulateDataTemplateCollection(UserControl mainView, DataTemplateManager dataTemplateManager)
        {
            // The manager is first tied to the main view, then told which view renders
            // AircraftConfigurationViewModel.
            dataTemplateManager.Init(mainView);
            dataTemplateManager.RegisterDataTemplate(typeof(AircraftConfiguration.ViewModels.AircraftConfigurationViewModel), typeof(Views.AircraftConfigurationView));

        }

        public override void PopulateViewModelCollection(ViewModelCollection viewModelCollection)
        {
            // Resolved from the container, so this is the same singleton whose ModuleMode the
            // entry points set.
            viewModelCollection.AddViewModel(_container.GetInstance<AircraftConfigurationViewModel>());
        }
        #endregion

        #region IModuleBuilder implementation
        public override MvvmModuleWrapperView InitializeZaldeDorModule()
        {
            // The mode is assigned before InitializeModuleWrapperView runs, so it is already in
            // place when the main view is built.
            _container.GetInstance<MvvmModuleWrapperViewModel>().ModuleMode = EModuleMode.ePPSModule;
            _container.GetInstance<AircraftConfigurationViewModel>().ModuleMode = EModuleMode.ePPSModule;
            return InitializeModuleWrapperView();
        }

        public override MvvmModuleWrapperView InitializeZaldeDorChildWindow()
        {
            _container.GetInstance<MvvmModuleWrapperViewModel>().ModuleMode = EModuleMode.ChildWindow;
            _container.GetInstance<AircraftConfigurationViewModel>().ModuleMode = EModuleMode.ChildWindow;
            return InitializeModuleWrapperView();
        }

        /// <summary>
        /// Shared by both entry points: builds the main view, then initialises the wrapper with the
        /// module, that view and a title text resource.
        /// </summary>
        private MvvmModuleWrapperView InitializeModuleWrapperView()
        {
            InitializeMainView();
            _container.GetInstance<MvvmModuleWrapperViewModel>().Init(_container.GetInstance<IModule>(), _container.GetInstance<MainView>(), Resources.TextResources.WrapperViewTitle);
            return _container.GetInstance<MvvmModuleWrapperView>();
        }

        public override UserControl InitializeMainView()
        {
            PerformLateBinding();

            // Replaces the static locator's messenger with one keyed by a new Guid each time this
            // runs.
            BannerHandling.BannerLocator.BannerMessenger = new BannerHandling.BannerMessenger(Guid.NewGuid());

            ViewModelCollection viewModelCollection = _container.GetInstance<ViewModelCollection>();
            PopulateViewModelCollection(viewModelCollection);

            DataTemplateManager dataTemplateManager = _container.GetInstance<DataTemplateManager>();
            MainView mainView = _container.GetInstance<MainView>();
            PopulateDataTemplateCollection(mainView, dataTemplateManager);

            // Runs last, after the view model collection and data templates are filled.
            mainView.SetInitialViewModel();

            return mainView;
        }
        #endregion
    }
}
