/*
 * A view model for a flight agenda screen. It loads the agenda through a repository taken from the
 * user's manager registry, exposes commands that its own ribbon buttons are bound to, and lets
 * rows be added, deleted or bulk-edited. Upload first saves the agenda, then expands it through
 * FlightAgendaCalculator into concrete flights. It sends those flights to either the newer or the
 * legacy scheduled-flight web service, chosen by a configuration feature flag, on a
 * BackgroundWorker while IsBusy is true. A second command starts an external auto-dispatch worker
 * process, and it is enabled only when the user's license includes that module.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using SelnoTix.Controller.RouteDataController;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.LegacyScheduledFlightServiceReference;
using SelnoTix.Foundation.ASWebServices.ScheduledFlightServiceReference;
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.UIInfrastructure.Ribbon;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using ASConfiguration;
using ASFlightAgenda;
using ASFlightAgenda.Entity;
using ASFlightAgenda.Mediator;
using ASUploadScheduleFlightsLegacy;
using ASInterfaces.UserInterfaces;
using ConfigurationUtilities;
using GalaSoft.MvvmLight.Command;

namespace FlightAgenda.ViewModels
{
    public class FlightAgendaViewModel : ASMainViewModelBase, IDisposable
    {
        /// <summary>
        /// Both loggers are created for the same type. _log records upload and save failures, while
        /// s_Log is used by the launch path and by the static license check.
        /// </summary>
        private static readonly ASLog _log = ASLogManager.Instance.GetLogger(typeof (FlightAgendaViewModel));
        private static ASLog s_Log = ASLogManager.Instance.GetLogger(typeof (FlightAgendaViewModel));
        /// <summary>
        /// This must be the concrete MFlightAgendaRepository, because the constructor fills it with
        /// an as-cast that yields null for any other implementation, and GetData is then called on
        /// it.
        /// </summary>
        private readonly MFlightAgendaRepository _repository;
        private readonly IMRPLRepository _rplRepository;
        private RelayCommand _addCommand;
        /// <summary>
        /// These three backing fields hold the bulk-edit values. Their setters copy a new value
        /// onto every row already in FlightAgenda.Flights.
        /// </summary>
        private string _allDays;
        private DateTime? _allFromDate;
        private DateTime? _allToDate;
        private RelayCommand _deleteCommand;
        private IEFlightAgenda _flightAgenda;
        private bool _isBusy;
        private RelayCommand<IUser> _openRplFileCommand;
        private RelayCommand<IUser> _saveFlightAgendaCommand;
        /// <summary>
        /// Holds the currently selected rows. ExecuteDeleteCommand removes exactly these from the
        /// agenda.
        /// </summary>
        private IList _selectedFlightAgandaItems;
        /// <summary>
        /// Set once in the constructor from the license check and only read afterwards, through
        /// CanAutoUpload.
        /// </summary>
        private bool _autoDispatchAllow;
        private RelayCommand _upLoadToFlightLogCommand;
        private CFlightAgendaRouteDataController _routeController;

        /// <summary>
        /// The command properties are assigned before CreateRibbonContent runs because each ribbon
        /// button captures the command reference at the moment it is built. Reordering these lines
        /// would hand the ribbon null commands.
        /// </summary>
        public FlightAgendaViewModel(IUserDependentModule module) : base(module)
        {
            SaveFlightAgendaCommand = new RelayCommand<IUser>(ExecuteSaveFlightCommand);
            UpLoadToFlightLogCommand = new RelayCommand(ExecuteUploadToFlightLogCommand, CanExecute);
            AddCommand = new RelayCommand(ExecuteAddCommand);
            DeleteCommand = new RelayCommand(ExecuteDeleteCommand);
            Title = "Flight Agenda";
            var flightAgendaRibbonContent = CreateRibbonContent();
            module.RibbonContent.Add(flightAgendaRibbonContent);
            // The manager comes from the per-user application instance, which is cast to
            // IManagersRepository. That same manager supplies both the agenda repository and the
            // RPL repository.
            var managers = ((IManagersRepository) EApplication.UserInstance(module.AssociatedUser)).ResolveManager(
                typeof (IMFlightAgendaManager)) as IMFlightAgendaManager;
            _repository = ((IMFlightAgendaManager) managers).GetFlightAgendaRepository() as MFlightAgendaRepository;
            // The agenda is loaded through the FlightAgenda setter, so bindings are notified of
            // the initial data.
            FlightAgenda = (_repository).GetData("");
            _rplRepository = managers.GetRPLRepository();
            _routeController = new CFlightAgendaRouteDataController(module.AssociatedUser);
            _autoDispatchAllow = AutoDispatchModuleIsLicensed(module.AssociatedUser);
        }

        /// <summary>
        /// Each read of this property builds a new RelayCommand. The ribbon keeps the instance it
        /// received when CreateRibbonContent read it, and its can-execute state is evaluated lazily
        /// from _autoDispatchAllow.
        /// </summary>
        public ICommand CalculateScheduleCommand => new RelayCommand(() => {LaunchAutoUpload(); }, () =>  CanAutoUpload());

        private bool CanAutoUpload()
        {
            return _autoDispatchAllow;
        }
        /// <summary>
        /// Locates the auto-dispatch worker executable and starts it for the current user without
        /// waiting for it to finish. A missing install produces a warning dialog, and any exception
        /// produces a generic error dialog plus a critical log entry.
        /// </summary>
        public void LaunchAutoUpload()
        {
            const string EXE_NAME = "ASAutoDispatchWorker.exe";

            try
            {
                ASDirectory dir = EApplication.GenericInstance.ApplicationSettings.GetProgramFilesDir(PPSPrograms.AutoDispatch);

                // In debug mode - try to find out application
                if (System.Configuration.ConfigurationManager.AppSettings["UseASAutoDispatchWorkerFromTFS"] != null)
                {
                    string moduleFolder = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
                    dir = new ASDirectory(string.Format(@"{0}\..\..\..\..\..\Backend Service Interfaces\ASAutoDispatchService.root\ASAutoDispatchWorker\bin\Debug", moduleFolder));
                }
            
                var exePath = Path.Combine(dir.Path, EXE_NAME);
                // Both the directory and the executable inside it must exist. Otherwise the user
                // is warned and nothing is launched.
                if(!dir.Exists || !File.Exists(exePath))
                {
                    MessageBox.Show("Auto dispatcher is not installed on this system", "AutoDispatch not found", MessageBoxButton.OK, MessageBoxImage.Warning);
                    return;
                }

            
                // The worker receives a single argument of the form username=<name>, built from
                // the associated user's UserNameString.
                var startInfo = new ProcessStartInfo
                    {
                        Arguments =string.Format("username={0}", AssociatedUser.UserNameString),
                        FileName = exePath
                    };

                // Disposing the Process object only releases this side's handle. The started
                // worker keeps running independently after the using block ends.
                using (var process = new Process
                    {
                        StartInfo = startInfo
                    })
                {
                    process.Start();
                }

            }
            catch(Exception e)
            { 
                MessageBox.Show("Unknown error while trying to launch PPS AutoDispatch. Please contact support");
                s_Log.CriticalError("Exception while launching auto upload", e);
            }
            
        }

        /// <summary>
        /// Like every property setter in this class, this one returns early on an unchanged value,
        /// so PropertyChanged fires only on a real change.
        /// </summary>
        public RelayCommand UpLoadToFlightLogCommand
        {
            get => _upLoadToFlightLogCommand;
            set
            {
                if (_upLoadToFlightLogCommand == value)
                    return;
                _upLoadToFlightLogCommand = value;
                RaisePropertyChanged(nameof(UpLoadToFlightLogCommand));
            }
        }

        public IEFlightAgenda FlightAgenda
        {
            get => _flightAgenda;
            set
            {
                if (_flightAgenda == value)
                    return;
                _flightAgenda = value;
                RaisePropertyChanged(nameof(FlightAgenda));
            }
        }

        public RelayCommand<IUser> SaveFlightAgendaCommand
        {
            get => _saveFlightAgendaCommand;
            set
            {
                if (_saveFlightAgendaCommand == value)
                    return;
                _saveFlightAgendaCommand = value;
                RaisePropertyChanged(nameof(SaveFlightAgendaCommand));
            }
        }

        /// <summary>
        /// A non-null value overwrites ToDate on every existing row. Setting null clears only the
        /// bulk field and leaves the rows untouched. Rows added later do not pick up the value.
        /// </summary>
        public DateTime? AllToDate
        {
            get => _allToDate;
            set
            {
                if (_allToDate == value)
                    return;
                _allToDate = value;
                RaisePropertyChanged(nameof(AllToDate));
                if (_allToDate == null) return;
                foreach (var varFlight in FlightAgenda.Flights)
                {
                    varFlight.ToDate = _allToDate.Value;
                }
            }
        }

        /// <summary>
        /// Same rules as AllToDate, applied to each row's FromDate.
        /// </summary>
        public DateTime? AllFromDate
        {
            get => _allFromDate;
            set
            {
                if (_allFromDate == value)
                    return;
                _allFromDate = value;
                RaisePropertyChanged(nameof(AllFromDate));
                if (_allFromDate == null) return;
                foreach (var varFlight in FlightAgenda.Flights)
                {
                    varFlight.FromDate = _allFromDate.Value;
                }
            }
        }

        /// <summary>
        /// Null, empty and the all-zero pattern "0000000" are stored and announced but not copied
        /// to the rows, so each row keeps its own Days value in those cases.
        /// </summary>
        public string AllDays
        {
            get => _allDays;
            set
            {
                if (_allDays == value)
                    return;
                _allDays = value;
                RaisePropertyChanged(nameof(AllDays));
                if (string.IsNullOrEmpty(_allDays)) return;
                if (_allDays == "0000000") return;
                foreach (var varFlight in FlightAgenda.Flights)
                {
                    varFlight.Days = _allDays;
                }
            }
        }

        public RelayCommand AddCommand
        {
            get => _addCommand;
            set
            {
                if (_addCommand == value)
                    return;
                _addCommand = value;
                RaisePropertyChanged(nameof(AddCommand));
            }
        }

        public RelayCommand DeleteCommand
        {
            get => _deleteCommand;
            set
            {
                if (_deleteCommand == value)
                    return;
                _deleteCommand = value;
                RaisePropertyChanged(nameof(DeleteCommand));
            }
        }

        public IList SelectedFlightAgandaItems
        {
            get => _selectedFlightAgandaItems;
            set
            {
                if (_selectedFlightAgandaItems == value)
                    return;
                _selectedFlightAgandaItems = value;
                RaisePropertyChanged(nameof(SelectedFlightAgandaItems));
            }
        }

        public bool IsBusy
        {
            get => _isBusy;
            set
            {
                if (_isBusy == value)
                    return;
                _isBusy = value;
                RaisePropertyChanged(nameof(IsBusy));
            }
        }

        /// <summary>
        /// Asks for confirmation, then removes the selected rows one at a time. The loop always
        /// takes list[0] and ends only when the selection count reaches zero, so it relies on each
        /// removal from Flights also dropping that row from SelectedFlightAgandaItems.
        /// </summary>
        private void ExecuteDeleteCommand()
        {
            if (
                MessageBox.Show("Delete items?", "Delete warning", MessageBoxButton.YesNo, MessageBoxImage.Question) !=
                MessageBoxResult.Yes) return;
            var list = SelectedFlightAgandaItems;
            var collection = FlightAgenda.Flights;
            while (list.Count > 0)
            {
                var index = collection.IndexOf((IEFlightAgendaItem) list[0]);
                collection.RemoveAt(index);
            }
        }

        /// <summary>
        /// Appends an empty row. The current AllFromDate, AllToDate and AllDays values are not
        /// applied to it.
        /// </summary>
        private void ExecuteAddCommand()
        {
            FlightAgenda.Flights.Add(new EFlightAgendaItem());
        }

        /// <summary>
        /// When the new web service is enabled, upload is allowed only if both the configured user
        /// and password are non-empty. On the legacy path it is always allowed. The ribbon tooltip
        /// set in CreateRibbonContent explains the disabled case.
        /// </summary>
        private bool CanExecute()
        {
            // Use new Flight Agenda web service functions
            if (ConfigurationHelper.GetConfiguration(AssociatedUser).Features.UseNewWebserviceBool)
            {
                var user = ConfigurationHelper.GetConfiguration(AssociatedUser).FlightAgenda.User;
                var password = ConfigurationHelper.GetConfiguration(AssociatedUser).FlightAgenda.Password;
                if (String.IsNullOrEmpty(user) || String.IsNullOrEmpty(password))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// IsBusy is set on the calling UI thread before the worker starts, and it is cleared in
        /// the completion handler whether or not the work failed.
        /// </summary>
        private void ExecuteUploadToFlightLogCommand()
        {
            IsBusy = true;
            var bw = new BackgroundWorker();
            bw.DoWork += (sender, args) =>
            {
                // The agenda is saved before calculation, so the stored agenda matches what is
                // uploaded. A save failure aborts the upload and is reported through args.Error.
                _repository.Save(FlightAgenda);
                var flights = new FlightAgendaCalculator().Calculate(FlightAgenda.Flights);

                // Use new Flight Agenda web service functions
                if (ConfigurationHelper.GetConfiguration(AssociatedUser).Features.UseNewWebserviceBool)
                {
                    var uploadFlightList = CreateScheduledUploadFlightList(flights).ToArray();
                    FlightChanges retval = null;
                    // Wait blocks the background thread until the async upload finishes. Any
                    // exception surfaces from Wait wrapped in an AggregateException, which the
                    // worker then reports as args.Error.
                    Task.Run(async () =>
                    {
                        var user = ConfigurationHelper.GetConfiguration(AssociatedUser).FlightAgenda.User;
                        var password = ConfigurationHelper.GetConfiguration(AssociatedUser).FlightAgenda.Password;
                        using (var service = WebServiceFactoryFacade.GetScheduledFlightService())
                        {
                            // The new service call sends the configured credentials, the current
                            // account name and the whole mapped flight array in one request.
                            retval = await service.UploadScheduledFlightsAsync(user, password, AssociatedUser.CurrentAccount.Name, uploadFlightList);
                        }
                    }).Wait();

                }
                // Fall back on legacy Flight Agenda web service functions
                else
                {
                    var uploadFlightList = CreateLegacyScheduledUploadFlightList(flights);
                    UploadFlightsResponse retval = null;
                    Task.Run(async () =>
                    {
                        using (var service = WebServiceFactoryFacade.GetLegacyScheduledFlightService())
                        {
                            // The legacy call needs no credentials. It sends only the account name
                            // and the mapped list.
                            retval = await service.UploadFlightsAsync(AssociatedUser.CurrentAccount.Name,
                                uploadFlightList);
                        }
                    }).Wait();
                }

                var flightCountUploaded = FlightAgenda.Flights.Count;
            };
            // Because the worker was started from the UI thread, this handler runs back on that
            // thread's synchronization context. That lets it reset IsBusy and show a dialog
            // directly.
            bw.RunWorkerCompleted += (sender, args) =>
            {
                IsBusy = false;
                if (args.Error == null)
                {
                    MessageBox.Show("Schedule flights uploaded", Title, MessageBoxButton.OK);
                }
                else
                {
                    _log.Warning("Error uploading flights", args.Error);
                    MessageBox.Show(args.Error.Message, "Error uploading flights", MessageBoxButton.OK, MessageBoxImage.Error);
                }
            };

            bw.RunWorkerAsync();
        }

        /// <summary>
        /// Maps each calculated flight, in input order, to the new service's Flight type. Each
        /// Flight gets two airports, tagged as departure and arrival, a single crew entry of type
        /// "PIC" holding flight.Pic, and automatic processing switched on.
        /// </summary>
        private List<Flight> CreateScheduledUploadFlightList(IEnumerable<IEFlightListSpecification> flights)
        {
            var flightList = new List<Flight>();
            foreach (var flight in flights)
            {
                var f = new Flight
                {
                    Airports = new[]
                    {
                        new Airport { Type = AirportType.Departure, Icao = flight.DepartureAirport },
                        new Airport { Type = AirportType.Arrival, Icao = flight.ArrivalAirport }
                    },
                    AircraftRegistration = flight.Aircraft,
                    ScheduledTimeOfDeparture = flight.Std,
                    ScheduledTimeOfArrival = flight.Sta,
                    CommercialFlightNumber = flight.FlightNumber,
                    Crew = new[]
                    {
                        new Crew { Type = "PIC", Code = flight.Pic }
                    },
                    AutomaticProcessing = true
                };

                flightList.Add(f);
            }

            return flightList;
        }

        /// <summary>
        /// Builds the legacy equivalent with flat fields, one clsUploadFlight per calculated
        /// flight. The current account name is repeated on every entry in PPSNAME.
        /// </summary>
        private  ArrayOfClsUploadFlight CreateLegacyScheduledUploadFlightList(IEnumerable<IEFlightListSpecification> flights)
        {
            var flightList = new ArrayOfClsUploadFlight();
            foreach (var flight in flights)
            {
                var f = new clsUploadFlight
                {
                    DEP = flight.DepartureAirport,
                    DEST = flight.ArrivalAirport,
                    ACFT = flight.Aircraft,
                    STD = flight.Std,
                    STA = flight.Sta,
                    FLT = flight.FlightNumber,
                    PPSNAME = AssociatedUser.CurrentAccount.Name,
                    CMD = flight.Pic
                };
                flightList.Add(f);
            }

            return flightList;
        }

        /// <summary>
        /// Saves the current agenda. Failures are logged as warnings and shown in an error dialog
        /// rather than rethrown.
        /// </summary>
        private void ExecuteSaveFlightCommand(IUser user)
        {
            try
            {
                _repository.Save(FlightAgenda);
            }
            catch(Exception ex)
            {
                _log.Warning("Error saving flight agenda", ex);
                MessageBox.Show(ex.Message, "Error saving flight agenda", MessageBoxButton.OK, MessageBoxImage.Error);
            }
        }

        /// <summary>
        /// Builds one ribbon page with two groups, for agenda actions and row editing. The upload
        /// button's tooltip is added only when the new web service is configured, and that setting
        /// is read once here, so later configuration changes do not update it.
        /// </summary>
        private ASRibbonContextPageGroup CreateRibbonContent()
        {
            var ribbonContext = new ASRibbonContextPageGroup
            {
                Header = "Flight Agenda",
                ContextColor = Colors.LightSkyBlue
            };
            var page = new ARibbonPage("Flight Agenda", true);
            var group1 = new ARibbonGroup("Flight Agenda");
            var uploadItem = new ARibbonBigButtonItem("Upload To Flight List", UpLoadToFlightLogCommand,
                "FlightAgenda_UploadToFlightList.png");
            if (ConfigurationHelper.GetConfiguration(AssociatedUser).Features.UseNewWebserviceBool)
            {
                uploadItem.ToolTip = "If disabled - Missing Credentials settings in Corporate Data - Flight Agenda configuration";
            }

            group1.Items.Add(new ARibbonBigButtonItem("Save Agenda", SaveFlightAgendaCommand, "FlightAgenda_Save.png"));
            group1.Items.Add(uploadItem);
            group1.Items.Add(new ARibbonBigButtonItem("Calculate and Upload", CalculateScheduleCommand, "FlightAgenda_calculate.png"));

            var group2 = new ARibbonGroup("Edit Flight Agenda");
            group2.Items.Add(new ARibbonBigButtonItem("Add Row", AddCommand, "FlightAgenda_AddRow.png"));
            group2.Items.Add(new ARibbonBigButtonItem("Delete Row", DeleteCommand, "FlightAgenda_DeleteRow.png"));
            page.Groups.Add(group1);
            page.Groups.Add(group2);
            ribbonContext.Pages.Add(page);
            return ribbonContext;
        }

        
        /// <summary>
        /// Returns true only when a license is found, its LicensedModules is non-null, and the
        /// AutoDispatch module is flagged. Any exception during the lookup is logged and treated as
        /// unlicensed.
        /// </summary>
        private static bool AutoDispatchModuleIsLicensed(IUser user)
        {
            try
            {
                var licenseManager = EApplication.GenericInstance.GetUserLicenseManager();
                var userLicense = licenseManager.GetUserLicense(user, true);
                if (userLicense != null && userLicense.LicensedModules != null)
                    return userLicense.LicensedModules.AutoDispatch;
                return false;
            }
            catch(Exception reset)
            {
                s_Log.FatalErrorFormat("An exception occurred while checking AutoDispatch license data. '{0}'", reset.Message);
                return false;
            }
        }

        /// <summary>
        /// Only managed cleanup happens here. With disposing false, nothing is released.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                _routeController?.Dispose();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
