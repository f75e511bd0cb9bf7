/*
 * Wires the airport information module into a SimpleInjector container and builds its views from
 * it. The constructors first register every service, view model and view as a singleton, then add
 * the popup handler and verify the container. After that only GetInstance calls follow, because
 * SimpleInjector allows no further registration once the container is verified or resolved from.
 * InitializeZaldeDorModule and InitializeZaldeDorChildWindow set the mode on the shared view
 * models, and for a child window also the initial code and date. Both then go through
 * InitializeModuleWrapperView and InitializeMainView, which set up the banner messenger and file
 * service, fill the view model and template collections, and return the wrapper view.
 */
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.UIInfrastructure.Interfaces;
using ASInterfaces.UserInterfaces;

using MvvmFoundation;
using MvvmFoundation.ModuleIntegration;
using MvvmFoundation.PopupHandling;

using SimpleInjector;
using MainView = MvvmFoundation.PopupHandling.MainView;
using System;
using System.Windows.Controls;
using WPFModule.AirportInformation.Implementations;
using WPFModule.AirportInformation.PopupHandling;
using WPFModule.AirportInformation.Services;
using WPFModule.AirportInformation.Services.DataAccess;
using WPFModule.AirportInformation.ViewModels;
using WPFModule.AirportInformation.Views;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.FlightPlanningViewBaseClasses;
using SelnoTix.Utility.ASIoUtility;
using ASConfiguration;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using System.IO;
using WPFModule.AirportInformation.Resources;
using SelnoTix.Legacy;

namespace WPFModule.AirportInformation
{
    /// <summary>
    /// This class is used for dependency injection.
    /// See SimpleInjector for more details.
    /// http://simpleinjector.codeplex.com/
    /// </summary>
    internal class DependencyInjector : AbstractModuleDependencyInjector, MvvmFoundation.PopupHandling.IDependencyInjector
    {

        #region fields
        /// <summary>
        /// Assigned only in the constructor, before PerformInjections registers this value as the
        /// IControlPanelService instance.
        /// </summary>
        private IControlPanelService _acukwikService;
        /// <summary>
        /// Only the five-argument constructor sets these two fields. In module mode they stay null
        /// and default, and only InitializeZaldeDorChildWindow reads them.
        /// </summary>
        private readonly string _icaoCode;
        private readonly DateTime _dateTime;
#endregion fields

        #region constructor

        public DependencyInjector(IModule module, IUser user, IControlPanelService acuKwikDataService)
            : base(module, user)
        {
            // Must be assigned before PerformInjections, which registers this field's value; in
            // the other order the container would receive null.
            _acukwikService = acuKwikDataService;
            PerformInjections();
            PerformPopupInjection();
            // Verification comes last because it locks the container. It also creates every
            // registration once, so a missing dependency fails here rather than when a view is
            // first shown.
            VerifyContainer();
        }

        /// <summary>
        /// The code and date are stored only after the chained constructor has built and verified
        /// the container; they are read later, in InitializeZaldeDorChildWindow.
        /// </summary>
        public DependencyInjector(IModule module, IUser user, IControlPanelService acuKwikDataService, string icaoCode, DateTime dateTime)
            : this(module, user, acuKwikDataService)
        {
            _icaoCode = icaoCode;
            _dateTime = dateTime;
        }

        #endregion constructor

        #region interface members

        #region IDependencyInjector

        /// <summary>
        /// Does nothing here, although InitializeMainView still calls it first.
        /// </summary>
        public override void PerformLateBinding()
        {
        }

        /// <summary>
        /// Every registration here is a singleton, so each GetInstance call returns the same
        /// object. That is how the values InitializeZaldeDorChildWindow sets on
        /// AirportInformationViewModel reach the instance later added to the view model collection.
        /// </summary>
        public override void PerformInjections()
        {
            //Services and business logic
            _container.Register<MainView>(Lifestyle.Singleton);

            _container.Register<IMainViewModel, MainViewModel>(Lifestyle.Singleton);
            _container.Register<ExitHandler>(Lifestyle.Singleton);
            _container.Register<ViewModelCollection>(Lifestyle.Singleton);
            _container.Register<DataTemplateManager>(Lifestyle.Singleton);

            //Services
            _container.Register<IDataAccessManager, DataAccessManager>(Lifestyle.Singleton);
            _container.Register<IDataObjectManager, DataObjectManager>(Lifestyle.Singleton);

            //Data access
            _container.Register<IDataProvider, DataProvider>(Lifestyle.Singleton);
            _container.Register<IFileIO, FileIO>(Lifestyle.Singleton);
            _container.Register<INavigationDataManager, NavigationDataManager>(Lifestyle.Singleton);

            //Web services
            _container.RegisterInstance<IControlPanelService>(_acukwikService);

            //ViewModels
            _container.Register<AirportInformationViewModel>(Lifestyle.Singleton);
            _container.Register<PopupContactViewModel>(Lifestyle.Singleton);
        }

        /// <summary>
        /// This runs separately from PerformInjections but still before VerifyContainer.
        /// AirportInformationViewModel takes IPopupHandler in its constructor, so verification
        /// needs this registration.
        /// </summary>
        public void PerformPopupInjection()
        {
            _container.Register<IPopupHandler, PopupHandler>(Lifestyle.Singleton);
        }

        public override void VerifyContainer()
        {
            _container.Verify();
        }

        /// <summary>
        /// Points the file service at the shared data folder of the user's current account, using
        /// AirportInfos.xml and userapt.csv there. It also passes the user's temporary PDF folder
        /// and the PDF licence key from settings. This runs every time the main view is built.
        /// </summary>
        private void InitializeFileIOService(IFileIO fileIOService)
        {
            string dataDir = ((ASPath)EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(PPSDataType.ASNotepad, _user.CurrentAccount)).Name;
            string airportInformationFilePath = Path.Combine(dataDir, "AirportInfos.xml");
            string userAirportMappingFilePath = Path.Combine(dataDir, "userapt.csv");
            var userPdfTempDirInfo = EApplication.GenericInstance.ApplicationSettings.GetUserTempPDFsDir();
            string userPdfTempDir = ((ASPath)userPdfTempDirInfo).Path;
            string cetelicenceKey = SelnoTixSettings.CeTeDynamicPdfLicenceKey;
            fileIOService.Init(airportInformationFilePath, userAirportMappingFilePath, userPdfTempDir, cetelicenceKey);
        }

        public override void PopulateDataTemplateCollection(UserControl mainView, DataTemplateManager dataTemplateManager)
        {
            // Init binds the manager to the main view before any view-model-to-view mapping is
            // registered.
            dataTemplateManager.Init(mainView);

            // Map viewmodels to views
            dataTemplateManager.RegisterDataTemplate(typeof(AirportInformationViewModel), typeof(AirportInformationView));
            dataTemplateManager.RegisterDataTemplate(typeof(PopupContactViewModel), typeof(PopupContactView));
        }

        public override void PopulateViewModelCollection(ViewModelCollection viewModelCollection)
        {
            viewModelCollection.AddViewModel(_container.GetInstance<AirportInformationViewModel>());
            viewModelCollection.AddViewModel(_container.GetInstance<PopupContactViewModel>());
        }

        private MvvmModuleWrapperView InitializeModuleWrapperView()
        {
            InitializeMainView();
            // The wrapper view model is given the module, the main view and the localized title
            // before the wrapper view itself is resolved.
            _container.GetInstance<MvvmModuleWrapperViewModel>().Init(_container.GetInstance<IModule>(), _container.GetInstance<MainView>(), LocalizedText.AirportInformationView_Title);

            return _container.GetInstance<MvvmModuleWrapperView>();
        }

        /// <summary>
        /// Mode, code and date are pushed into the singleton view models before
        /// InitializeModuleWrapperView builds the main view and sets its initial view model.
        /// </summary>
        public override MvvmModuleWrapperView InitializeZaldeDorChildWindow()
        {
            _container.GetInstance<MvvmModuleWrapperViewModel>().ModuleMode = EModuleMode.PPSChildWindow;
            _container.GetInstance<AirportInformationViewModel>().ModuleMode = EModuleMode.PPSChildWindow;
            _container.GetInstance<AirportInformationViewModel>().SetInitialICAOCode(_icaoCode);
            _container.GetInstance<AirportInformationViewModel>().SetDateTime(_dateTime);

            return InitializeModuleWrapperView();
        }

        /// <summary>
        /// No code or date is set here; in module mode the view model falls back to the current UTC
        /// time.
        /// </summary>
        public override MvvmModuleWrapperView InitializeZaldeDorModule()
        {
            _container.GetInstance<MvvmModuleWrapperViewModel>().ModuleMode = EModuleMode.PPSModule;
            _container.GetInstance<AirportInformationViewModel>().ModuleMode = EModuleMode.PPSModule;

            return InitializeModuleWrapperView();
        }

        public override UserControl InitializeMainView()
        {
            PerformLateBinding();
            // A fresh messenger with a new Guid replaces the static one on every main view build.
            // AirportInformationViewModel reads its banner from ExternalsLocator.BannerMessenger
            // and posts all its messages through it.
            ExternalsLocator.BannerMessenger = new BannerMessenger(Guid.NewGuid());
            IFileIO fileIOService = _container.GetInstance<IFileIO>();
            InitializeFileIOService(fileIOService);

            ViewModelCollection viewmodelCollection = _container.GetInstance<ViewModelCollection>();
            // The view model collection and the data templates are both filled before
            // SetInitialViewModel is called on the view.
            PopulateViewModelCollection(viewmodelCollection);

            DataTemplateManager dataTemplateManager = _container.GetInstance<DataTemplateManager>();
            MainView view = _container.GetInstance<MainView>();
            PopulateDataTemplateCollection(view, dataTemplateManager);

            view.SetInitialViewModel();

            return view;
        }

        #endregion IDependencyInjector

        #endregion interface members
    }
}
