/*
 * Hosts the flight planning screen for a new flight or an existing one, depending on the type of
 * the constructor argument. An IUser starts a new flight. An EFlightSpecification opens that
 * flight and takes its user. The constructor sets the user, builds the layout handler, view and
 * view model, then registers the module for keyboard focus, in that order. Key holds the flight's
 * Gufi, and Content is backed by a dependency property.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.FlightPlanning.Layout;
using SelnoTix.FlightPlanning.Layout.DataModel;
using SelnoTix.FlightPlanning.View;
using SelnoTix.FlightPlanning.ViewModel;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.WelnoRex;
using ASInterfaces.UserInterfaces;
using Infrastructure;
using Infrastructure.BaseClasses;
using Infrastructure.Utility;
using System;
using System.IO;
using System.Windows;
using System.Windows.Controls;

namespace SelnoTix.FlightPlanning
{
    public class FlightPlanningModule : BaseUserDependentModule, IUniqueDataModule, IShouldWarnUserBeforeClosing
    {
        /// <summary>
        /// Holds either an IUser or an EFlightSpecification, and both SetAssociatedUser and
        /// InitializeModule branch on its type.
        /// </summary>
        private readonly object m_ConstructorArgument;
        private readonly ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(FlightPlanningModule));

        public static readonly DependencyProperty ContentProp = DependencyProperty.Register("Content", typeof(UserControl), typeof(FlightPlanningModule));

        public FlightPlanningModule(IModuleSpecification specification, object constructorArgument) : base(specification)
        {
            m_ConstructorArgument = constructorArgument;
            SetAssociatedUser();
            InitializeModule();
            KeyboardEventListener.Instance.SetFocusedModule(this);
        }

        private void SetAssociatedUser()
        {
            if (m_ConstructorArgument is IUser)
            {
                var user = (IUser)m_ConstructorArgument;
                AssociatedUser = user;
            }
            else
            {
                // Any argument that is not an IUser is cast here, so another type throws
                // InvalidCastException. A null argument becomes a null flight, and reading its
                // User throws NullReferenceException.
                var flight = (EFlightSpecification)m_ConstructorArgument;
                AssociatedUser = flight.User;
            }
            if (AssociatedUser != null)
            {
                // The user's settings are read and the result is discarded, so only the getter's
                // side effects matter.
                _ = ASConfiguration.EApplication.UserInstance(AssociatedUser).UserSettings;
            }
        }

        public void InitializeModule()
        {
            // A new identifier is made per module. Telemetry starts only for new flights, and the
            // new flight later receives the same identifier.
            Guid telemetryIdentifier = Guid.NewGuid();
            if (m_ConstructorArgument is IUser)
            {
                TelemetryController.Telemetry.StartTimeSequence(telemetryIdentifier, "Create new flight", (IUser)m_ConstructorArgument);
                TelemetryController.Telemetry.TrackTimeSequence(telemetryIdentifier, "Begin", (IUser)m_ConstructorArgument, DateTime.Now);
            }
            // Upgrade runs only while UpdateSettings is set. Clearing and saving the flag stops it
            // from running on later module openings.
            if (Properties.Settings.Default.UpdateSettings)
            {
                Properties.Settings.Default.Upgrade();
                Properties.Settings.Default.UpdateSettings = false;
                Properties.Settings.Default.Save();
            }
            var dataProvider = new DataProvider(new FileIO());
            // Saved layouts come from a FlightPlanningViews subfolder of the user interface
            // persistence folder.
            string layoutFolder = Path.Combine(LordeDorettings.GetUserInterfacePersistenceFolder(), "FlightPlanningViews");
            dataProvider.Init(layoutFolder);
            var layoutHandler = new LayoutHandler(new DataAccessManager(dataProvider));
            if (m_ConstructorArgument is IUser)
            {
                s_Log.Debug("Initializing flight view");
                var view = new FlightView();
                // The view and the view model share the same layout handler.
                view.Insert(layoutHandler);
                Content = view;
                s_Log.Debug("Initializing flight view model");
                var viewModel = new FlightViewModel(this);
                viewModel.Insert(layoutHandler);
                EFlightSpecification flight = viewModel.Flight;
                // Key stays empty when the view model produced no flight.
                Key = "";
                if (flight != null)
                {
                    Key = flight.Gufi.ToString();
                    PerformanceReportLogger.Stop(PerformanceReportLogger.StartNewFlightPlanGuid, PerformanceActionType.NewFlight, string.Format("New flight via NewFlightPlan button - Gufi:{0}", flight.Gufi));
                    PerformanceReportLogger.Start(flight.Gufi, PerformanceActionType.UploadToCrewBriefing, "New flight via NewFlightPlan button until meessage due 'Uploaded to CrewBriefing'", "");
                    flight.TelemetryIdentifier = telemetryIdentifier;
                }
                Content.DataContext = viewModel;
                RibbonContent = viewModel.RibbonItems;
                RibbonContextTitle = "New Flight Planning";
                // Returning here keeps the existing-flight branch below from also running.
                return;
            }
            if (m_ConstructorArgument is EFlightSpecification)
            {
                var flight = (EFlightSpecification)m_ConstructorArgument;
                var view = new FlightView();
                view.Insert(layoutHandler);
                Content = view;
                var viewModel = new FlightViewModel(this, flight);
                viewModel.Insert(layoutHandler);
                Content.DataContext = viewModel;
                RibbonContent = viewModel.RibbonItems;
                RibbonContextTitle = "Flight Planning";
                // An is-check is false for null, so flight is never null here and Key is always
                // its Gufi.
                Key = flight != null ? flight.Gufi.ToString() : "";
            }
        }

        public override UserControl Content
        {
            get { return (UserControl)GetValue(ContentProp); }
            set
            {
                // Raises a named property change on top of the dependency property update.
                SetValue(ContentProp, value);
                RaisePropertyChanged("Content");
            }
        }

        public bool ShouldWarnUserBeforeClosing()
        {
            return true;
        }
    }
}
