/*
 * Builds the Simple Injector container for the module and assembles its user interface. The
 * constructor registers every service as a singleton and then verifies the container. Registration
 * has to come first, because Simple Injector rejects new registrations once the container has been
 * verified or used. InitializeZaldeDorModule and InitializeZaldeDorChildWindow set the module mode
 * on both view models and then share one path. That path initializes the main view, initializes
 * the wrapper view model with the module, the main view and the title, and returns the wrapper
 * view.
 */
using System;
using MvvmFoundation;
using MvvmFoundation.ModuleIntegration;
using FlowInformationAndTracks.DataAccess;
using FlowInformationAndTracks.ViewModels;
using SimpleInjector;
using Resources = FlowInformationAndTracks.Resources;
using FlowInformationAndTracks.Views;
using SelnoTix.UIInfrastructure.Interfaces;
using ASInterfaces.UserInterfaces;
using System.Windows.Controls;
using FlowInformationAndTracks.BannerHandling;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Legacy;

namespace FlowInformationAndTracks
{
  internal class DependencyInjector : AbstractModuleDependencyInjector
  {
    public DependencyInjector(IModule module, IUser user) : base(module, user)
    {
      PerformInjections();
      VerifyContainer();
    }

    #region IDependencyInjector Members

    public override void PerformInjections()
    {
      // Because these are singletons, the view model instances whose ModuleMode is set below are
      // the same ones the views later show.
      _container.Register<MainView>(Lifestyle.Singleton);
      _container.Register<IMainViewModel, MainViewModel>(Lifestyle.Singleton);
      _container.Register<ExitHandler>(Lifestyle.Singleton);
      _container.Register<ViewModelCollection>(Lifestyle.Singleton);
      _container.Register<DataTemplateManager>(Lifestyle.Singleton);

      _container.Register<IDataAccessManager, DataAccessManager>(Lifestyle.Singleton);
      _container.Register<IDataProvider, DataProvider>(Lifestyle.Singleton);
      _container.Register<IFileIO, FileIO>(Lifestyle.Singleton);
      _container.Register<IFileUploadIntegration, FileUploadIntegration>(Lifestyle.Singleton);

      _container.Register<FlowInformationAndTracksViewModel>(Lifestyle.Singleton);
    }

    public override void VerifyContainer()
    {
      // Verify builds each registration once and throws on configuration errors, so a broken
      // dependency graph fails here, during module construction.
      _container.Verify();
    }

    public override void PerformLateBinding()
    {
    }

    public override void PopulateDataTemplateCollection(UserControl mainView, DataTemplateManager dataTemplateManager)
    {
      dataTemplateManager.Init(mainView);
      // Pairs the view model type with the view type that displays it.
      dataTemplateManager.RegisterDataTemplate(typeof(FlowInformationAndTracksViewModel), typeof(FlowInformationAndTracksView));
    }

    public override void PopulateViewModelCollection(ViewModelCollection viewModelCollection)
    {
      viewModelCollection.AddViewModel(_container.GetInstance<FlowInformationAndTracksViewModel>());
    }

    public override MvvmModuleWrapperView InitializeZaldeDorModule()
    {
      _container.GetInstance<MvvmModuleWrapperViewModel>().ModuleMode = EModuleMode.Ppsmodule;
      _container.GetInstance<FlowInformationAndTracksViewModel>().ModuleMode = EModuleMode.Ppsmodule;

      return InitializeModuleWrapperView();
    }

    public override MvvmModuleWrapperView InitializeZaldeDorChildWindow()
    {
      _container.GetInstance<MvvmModuleWrapperViewModel>().ModuleMode = EModuleMode.ChildWindow;
      _container.GetInstance<FlowInformationAndTracksViewModel>().ModuleMode = EModuleMode.ChildWindow;

      return InitializeModuleWrapperView();
    }

    private MvvmModuleWrapperView InitializeModuleWrapperView()
    {
      InitializeMainView();
      _container.GetInstance<MvvmModuleWrapperViewModel>().Init(_container.GetInstance<IModule>(), _container.GetInstance<MainView>(), Resources.TextResources.WrapperViewTitle);
      return _container.GetInstance<MvvmModuleWrapperView>();
    }

    #endregion IDependencyInjector Members

    /// <summary>
    /// Initializes the main view and its dependency parts.
    /// </summary>
    public override UserControl InitializeMainView()
    {
      PerformLateBinding();
      // A new messenger with a fresh Guid is installed on every call. It must exist before any
      // view binds BannerViewModel, which reads it through BannerLocator.
      BannerLocator.BannerMessenger = new BannerMessenger(Guid.NewGuid());

      IFileIO fileIO = _container.GetInstance<IFileIO>();
      InitializeFileIOService(fileIO);

      ViewModelCollection viewModels = _container.GetInstance<ViewModelCollection>();
      // The feature view model has to be in the collection before SetInitialViewModel runs, since
      // the main view model looks it up there by type.
      PopulateViewModelCollection(viewModels);

      DataTemplateManager dataTemplateManager = _container.GetInstance<DataTemplateManager>();

      MainView main = _container.GetInstance<MainView>();
      PopulateDataTemplateCollection(main, dataTemplateManager);
      main.SetInitialViewModel();

      return main;
    }

    private void InitializeFileIOService(IFileIO fileIO)
    {
      // Init receives the WX folder, the user's temporary PDF folder path and the PDF library
      // licence key, all read from application settings.
      string dwxFolderPath = PPS2CBSettings.WXDir;
      ASDirectory dynamicPDFsFolderPath = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetUserTempPDFsDir();
      string dynamicPDFLicense = SelnoTixSettings.CeTeDynamicPdfLicenceKey;

      fileIO.Init(dwxFolderPath, dynamicPDFsFolderPath.Path, dynamicPDFLicense);
    }
  }
}
