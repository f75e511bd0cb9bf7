/*
 * Backs the dialog that creates or edits one route. The constructor either makes a new item with
 * the next free Id or works on a clone of the chosen one, picks an aircraft from the last-used
 * setting, and revalidates a stored invalid route. Edits flow through RouteToEdit, whose
 * PropertyChanged fills an empty name and refreshes the commands' enabled state. The flight level
 * text properties parse user input into ASFeetFlightLevel values, and IDataErrorInfo reports
 * errors for the initial level. Save, Save As New and Cancel all end in OnFinished, which stores
 * the selected aircraft name and raises Finished with the action the parent should take.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Controls;
using System.Windows.Forms;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.RouteEditor.ViewModel.Converters;
using SelnoTix.RouteEditor.ViewModel.Fastrouting;
using SelnoTix.RouteEditor.ViewModel.Helpers;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASStringUtility;
using SelnoTix.Utility.ASUnits.Pressure;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using GalaSoft.MvvmLight.Command;
using RouteImportExportUtility;
using Telerik.Windows.Controls;
using IUser = ASInterfaces.UserInterfaces.IUser;
using SaveFileDialog = Microsoft.Win32.SaveFileDialog;

namespace SelnoTix.RouteEditor.ViewModel
{
    public class EditRouteViewModel : ASViewModelBase, IDataErrorInfo
    {
        /// <summary>
        /// Parent, User and NavDataSet are set first because GetNextRouteListViewItemId reads
        /// Parent and the aircraft repository is looked up for User; a null routeToEdit puts the
        /// dialog into create mode.
        /// </summary>
        public EditRouteViewModel(RouteEditorViewModel parent, RouteListViewItem routeToEdit)
        {
            Parent = parent;
            User = parent.AssociatedUser;
            NavDataSet = parent.SelectedNavCycle.DataSet;

            IsCreateRouteInProgress = false;

            if (routeToEdit == null)
            {
                // The new Id is one past the highest in the parent's list, so no route then in the
                // list shares it and DoesOtherRouteExist cannot match the new route against an
                // existing entry by Id.
                RouteToEdit = new RouteListViewItem { Id = GetNextRouteListViewItemId() };
                IsCreateRouteInProgress = true;
            }
            else
            {
                // Edits go to the object returned by Clone rather than to the item passed in.
                RouteToEdit = (RouteListViewItem)routeToEdit.Clone();
            }
            // The handler is attached before validation below, so any change validation makes to
            // RouteToEdit also runs AutoGenerateRouteName and refreshes the commands.
            RouteToEdit.RegisterForPropertyChanged();
            RouteToEdit.PropertyChanged += RouteToEdit_PropertyChanged;
            AircraftRepo = ASConfiguration.EApplication.UserInstance(User).AircraftManager.GetAircraftRepository();
            InitializeSelectedAircraft();
            // Only an existing route whose IsValid holds false is revalidated on open; a null
            // IsValid or a new route skips this.
            if (RouteToEdit.IsValid.HasValue)
            {
                if (!RouteToEdit.IsValid.Value && !IsCreateRouteInProgress)
                {
                    ValidateRoute(RouteToEdit);
                }
            }
            // Clearing IsDirty after all setup steps makes the dialog open unmodified, and since
            // SaveRoute_CanExecute requires IsDirty, Save stays disabled until a later change.
            RouteToEdit.IsDirty = false;
            RouteToEdit.EnableIsDirty();
        }


        /// <summary>
        /// Returns 0 when there is no parent or no routes, otherwise the largest Id among non-null
        /// routes plus one; for example, Ids 3 and 7 give 8.
        /// </summary>
        private int GetNextRouteListViewItemId()
        {
            if (Parent == null || Parent.Routes == null || !Parent.Routes.Any())
            {
                return 0;
            }
            return Parent.Routes.Where(r => r != null).Max(r => r.Id) + 1;
        }


        /// <summary>
        /// Runs on every property change of RouteToEdit, so a name appears as soon as both airports
        /// are filled and the command buttons follow the route's current state.
        /// </summary>
        private void RouteToEdit_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            AutoGenerateRouteName();
            RaiseAllCanExecuteChanged();
        }


        /// <summary>
        /// Fills the name only while it is empty and both airports are set; for example, EDDF and
        /// EGLL give "EDDF-EGLL". Once a name exists, later calls return at the first check, so
        /// changing an airport never rewrites it.
        /// </summary>
        private void AutoGenerateRouteName()
        {
            if (!string.IsNullOrEmpty(RouteToEdit.Name))
            {
                return;
            }
            if (string.IsNullOrEmpty(RouteToEdit.DepartureAirport) || string.IsNullOrEmpty(RouteToEdit.DestinationAirport))
            {
                return;
            }
            RouteToEdit.Name = string.Format("{0}-{1}", RouteToEdit.DepartureAirport, RouteToEdit.DestinationAirport);
        }


        private IEAircraft _selectedAircraft;
        private string _errorMessage;
        
        /// <summary>
        /// Picks the aircraft whose name matches the stored last-used name. It falls back to the
        /// first aircraft from the repository when the stored name is empty or matches none. With
        /// no aircraft at all, the selection is null.
        /// </summary>
        private void InitializeSelectedAircraft()
        {
            EAircraft selected = null;
            var lastUsedAC = GetLastUsedAircraftName();
            if (string.IsNullOrEmpty(lastUsedAC))
            {
                selected = GetFirstAvailableAircraft();
            }
            else
            {
                selected = GetLastUsedAircraft(lastUsedAC);
            }
            SelectedAircraft = selected;
        }


        /// <summary>
        /// Runs from OnFinished on Save, Save As New and Cancel. With no selected aircraft, nothing
        /// is written and the earlier content stays. Any IO error is only logged, so finishing the
        /// dialog goes on.
        /// </summary>
        private void TrySaveLastUsedAircraft()
        {
            try
            {
                var fileName = LastUsedSettingsHelper.GetLastUsedAircraftFileName(true);
                if (SelectedAircraft == null)
                {
                    return;
                }
                File.WriteAllText(fileName, SelectedAircraft.Name);
            }
            catch (Exception ex)
            {
                GetLogger().Debug(string.Format("An error occurred saving the last used aircraft: {0}", ex));
            }
        }


        /// <summary>
        /// The whole file content is used as the name with no trimming, so it must equal
        /// EAircraft.Name exactly for GetLastUsedAircraft to match.
        /// </summary>
        private string GetLastUsedAircraftName()
        {
            return File.ReadAllText(LastUsedSettingsHelper.GetLastUsedAircraftFileName(true));
        }


        /// <summary>
        /// Names are compared with ==, an ordinal case-sensitive match.
        /// </summary>
        private EAircraft GetLastUsedAircraft(string lastUsedAircraftName)
        {
            if (AvailableAircrafts == null || !AvailableAircrafts.Any())
            {
                return null;
            }
            foreach (var acft in AvailableAircrafts)
            {
                if (acft.Name == lastUsedAircraftName)
                {
                    return acft;
                }
            }
            return GetFirstAvailableAircraft();
        }


        private EAircraft GetFirstAvailableAircraft()
        {
            return AvailableAircrafts.FirstOrDefault();
        }


        private RelayCommand<RouteListViewItem> _editInFastRoutingCommand;

        /// <summary>
        /// Each command is created on the first read of its property, so bindings and
        /// RaiseAllCanExecuteChanged share one instance per command.
        /// </summary>
        public RelayCommand<RouteListViewItem> EditInFastRoutingCommand
        {
            get
            {
                if (_editInFastRoutingCommand == null)
                {
                    _editInFastRoutingCommand = new RelayCommand<RouteListViewItem>(EditRouteInFastrouting,
                       EditRouteInFastrouting_CanExecute);
                }
                return _editInFastRoutingCommand;
            }
        }


        private RelayCommand<RouteListViewItem> _saveAsNewRouteCommand;

        public RelayCommand<RouteListViewItem> SaveAsNewRouteCommand
        {
            get
            {
                if (_saveAsNewRouteCommand == null)
                {
                    _saveAsNewRouteCommand = new RelayCommand<RouteListViewItem>(SaveRouteAsNewRoute,
                       SaveRouteAsNewRoute_CanExecute);
                }
                return _saveAsNewRouteCommand;
            }
        }

        private RelayCommand<RouteListViewItem> _saveRouteCommand;

        public RelayCommand<RouteListViewItem> SaveRouteCommand
        {
            get
            {
                if (_saveRouteCommand == null)
                {
                    _saveRouteCommand = new RelayCommand<RouteListViewItem>(SaveRoute,
                       SaveRoute_CanExecute);
                }
                return _saveRouteCommand;
            }
        }

        private RelayCommand<RouteListViewItem> _validateRouteCommand;

        public RelayCommand<RouteListViewItem> ValidateRouteCommand
        {
            get
            {
                if (_validateRouteCommand == null)
                {
                    _validateRouteCommand = new RelayCommand<RouteListViewItem>(ValidateRoute,
                       ValidateRoute_CanExecute);
                }
                return _validateRouteCommand;
            }
        }


        private RelayCommand _cancelCommand;

        public RelayCommand CancelCommand
        {
            get
            {
                if (_cancelCommand == null)
                {
                    _cancelCommand = new RelayCommand(Cancel,
                       Cancel_CanExecute);
                }
                return _cancelCommand;
            }
        }


        /// <summary>
        /// Handlers receive the action for the parent and, for saves, the route passed as the
        /// command parameter, or null on cancel.
        /// </summary>
        public event EventHandler<RouteEditFinishedEventArgs> Finished;


        private RouteEditorViewModel Parent { get; set; }
        private IUser User { get; set; }
        private INAVDataSet NavDataSet { get; set; }


        public RouteListViewItem RouteToEdit { get; private set; }
        /// <summary>
        /// Builds a new collection from the repository on every read, keeping only entries that are
        /// EAircraft; each of the helper lookups above reads it again.
        /// </summary>
        public ObservableCollection<EAircraft> AvailableAircrafts
        {
            get
            {
                return new ObservableCollection<EAircraft>(AircraftRepo.GetAllAircrafts().OfType<EAircraft>());
            }
        }
        public IEAircraft SelectedAircraft
        {
            get
            {
                return _selectedAircraft;
            }
            set
            {
                _selectedAircraft = value;
                RaisePropertyChanged("SelectedAircraft");
            }
        }
        public string ErrorMessage
        {
            get
            {
                return _errorMessage;
            }
            set
            {
                _errorMessage = value;
                RaisePropertyChanged("ErrorMessage");
            }
        }
        private IMAircraftRepository AircraftRepo { get; set; }


        /// <summary>
        /// Empty text and text that ParseFlightlevel rejects both store null. After invalid input
        /// the getter therefore returns an empty string, and the error indexer reports the field as
        /// required.
        /// </summary>
        public string InitialFlightlevelString
        {
            get
            {
                if (RouteToEdit == null || RouteToEdit.InitialFlightlevel == null)
                {
                    return string.Empty;
                }
                return RouteToEdit.InitialFlightlevel.ToString();
            }
            set
            {
                if (RouteToEdit == null)
                {
                    return;
                }



                RouteToEdit.InitialFlightlevel = ParseFlightlevel(value);


                RaisePropertyChanged("InitialFlightlevelString");
            }
        }



        /// <summary>
        /// Same text conversion as InitialFlightlevelString, but this level and the maximum have no
        /// entry in the error indexer.
        /// </summary>
        public string MinFlightlevelString
        {
            get
            {
                if (RouteToEdit == null || RouteToEdit.MinFlightlevel == null)
                {
                    return string.Empty;
                }
                return RouteToEdit.MinFlightlevel.ToString();
            }
            set
            {
                if (RouteToEdit == null)
                {
                    return;
                }
                RouteToEdit.MinFlightlevel = ParseFlightlevel(value);
                RaisePropertyChanged("MinFlightlevelString");
            }
        }
        public string MaxFlightlevelString
        {
            get
            {
                if (RouteToEdit == null || RouteToEdit.MaxFlightlevel == null)
                {
                    return string.Empty;
                }
                return RouteToEdit.MaxFlightlevel.ToString();
            }
            set
            {
                if (RouteToEdit == null)
                {
                    return;
                }
                RouteToEdit.MaxFlightlevel = ParseFlightlevel(value);
                RaisePropertyChanged("MaxFlightlevelString");
            }
        }



        /// <summary>
        /// Non-numeric text is accepted only with an F or FL prefix. Numeric text goes to
        /// ASFeetFlightLevel.TryParse first. If that rejects it, the text is accepted only as a
        /// whole number ending in 0 or 5: "125" then gives a level of 125, while "12.5" and "123"
        /// give null.
        /// </summary>
        private ASFeetFlightLevel ParseFlightlevel(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return null;
            }
            if (!value.IsNumeric())
            {
                if (!IsFlightlevelString(value))
                {
                    return null;
                }
                return GetFlightlevelFromFlightlevelString(value);
            }
            else
            {
                ASFeetFlightLevel ft;
                if(ASFeetFlightLevel.TryParse(value, out ft, AmbiguousIntegerBehaviour.Ambiguous))
                {
                    return ft;
                }
                
                // The cast truncates, so "12.5" becomes 12 here; the comparison below with the
                // unrounded double finds a difference of 0.5 and rejects it.
                var intValue = (int)Convert.ToDouble(value);
                
                // case: value contains non-zero decimals 
                var doubleValue = Convert.ToDouble(value);
                var difference = Math.Abs(doubleValue - intValue);
                if (difference > double.Epsilon)
                {
                    return null;
                }

                //case: value is an integer
                //now check to see if the integer ends on a 5 or 0
                if (intValue.ToString().EndsWith("0") || intValue.ToString().EndsWith("5"))
                {
                    return new ASFeetFlightLevel(intValue);
                }
                return null;
            }
        }




        /// <summary>
        /// Strips a leading "FL" and then a leading "F", and puts "F" back before TryParse, so
        /// "FL350" and "F350" both parse as "F350"; a remainder that is not numeric gives null.
        /// </summary>
        private ASFeetFlightLevel GetFlightlevelFromFlightlevelString(string value)
        {
            if (value == null)
            {
                return null;
            }
            if (!value.StartsWith("FL") && !value.StartsWith("F"))
            {
                return null;
            }

            if (value.StartsWith("FL"))
            {
                value = value.Substring(2);
            }

            // This check runs on the already shortened value, so "FLF350" loses both prefixes and
            // also ends as "350".
            if (value.StartsWith("F"))
            {
                value = value.Substring(1);
            }

            if (!value.IsNumeric())
            {
                return null;
            }

            ASFeetFlightLevel fl;
            if (!ASFeetFlightLevel.TryParse("F" + value, out fl, AmbiguousIntegerBehaviour.Ambiguous))
            {
                return null;
            }
            return fl;
        }


        /// <summary>
        /// Any text starting with F passes, since "FL" also starts with "F"; the part after the
        /// prefix is checked later in GetFlightlevelFromFlightlevelString.
        /// </summary>
        private bool IsFlightlevelString(string value)
        {
            if (value == null)
            {
                return false;
            }
            return value.StartsWith("FL") || value.StartsWith("F");
        }


        private bool _isBusy;
        private string _busyContent;

        /// <summary>
        /// Set together with BusyContent by EditRouteInFastrouting around the external edit.
        /// </summary>
        public bool IsBusy
        {
            get
            {
                return _isBusy;
            }
            set
            {
                _isBusy = value;
                RaisePropertyChanged("IsBusy");
            }
        }

        public string BusyContent
        {
            get
            {
                return _busyContent;
            }
            set
            {
                _busyContent = value;
                RaisePropertyChanged("BusyContent");
            }
        }


        /// <summary>
        /// Waits without blocking the calling thread, polling once a second until the external edit
        /// ends; the busy indicator is set before the wait starts.
        /// </summary>
        private async void EditRouteInFastrouting(RouteListViewItem routeListViewItem)
        {
            IsBusy = true;
            BusyContent = "Edit route in FastRouting in progress...";
            try
            {
                var mgr = new FastroutingManager(NavDataSet, User);
                // The manager is given RouteToEdit and the selected aircraft, while the results
                // below are written to the command parameter.
                mgr.EditRouteInFastRouting(RouteToEdit, SelectedAircraft);

                while (mgr.EditRouteInFastRoutingInProgress)
                {
                    await Task.Delay(1000);
                }

                // On failure only the manager's message is shown; the route keeps its previous
                // ATCRoute and initial level.
                if (!mgr.IsSuccess)
                {
                    ErrorMessage = mgr.ErrorMessage;
                    return;
                }

                routeListViewItem.ATCRoute = mgr.ATCRoute;
                routeListViewItem.InitialFlightlevel = mgr.Flightlevel;
            }
            catch (Exception ex)
            {
                // Exceptions are logged and shown. The finally block clears the busy state on
                // every path, including the failure return above.
                GetLogger().Debug(string.Format("An error occurred during EditRouteInFastrouting: {0}", ex));
                ErrorMessage = ex.Message;
            }
            finally
            {
                IsBusy = false;
                BusyContent = string.Empty;
            }
        }


        /// <summary>
        /// Enabled only when RouteToEdit has both airports and an initial level; the command
        /// parameter is not checked.
        /// </summary>
        private bool EditRouteInFastrouting_CanExecute(RouteListViewItem routeListViewItem)
        {
            if (RouteToEdit == null)
            {
                return false;
            }
            if (string.IsNullOrEmpty(RouteToEdit.DepartureAirport) || string.IsNullOrEmpty(RouteToEdit.DestinationAirport))
            {
                return false;
            }
            if (RouteToEdit.InitialFlightlevel == null)
            {
                return false;
            }
            return true;
        }
        
        /// <summary>
        /// Asks two questions in order: first whether to save as a new route, then, if a route with
        /// the same airports, type and variant exists, whether to go on. Declining either leaves
        /// the dialog open and raises nothing.
        /// </summary>
        private void SaveRouteAsNewRoute(RouteListViewItem routeListViewItem)
        {
            ErrorMessage = string.Empty;

            if (!VerifyShouldSaveAsNewRoute(routeListViewItem))
            {
                return;
            }

            if (!CheckForOtherRoute(routeListViewItem))
            {
                return;
            }

            OnFinished(
                new RouteEditFinishedEventArgs(AfterRouteEditAction.SaveAsNewAndReload, routeListViewItem));
        }

        /// <summary>
        /// Returns true without prompting when there is no duplicate; otherwise only OK on the
        /// warning lets the save go ahead.
        /// </summary>
        private bool CheckForOtherRoute(RouteListViewItem routeListViewItem)
        {
            if (!DoesOtherRouteExist(routeListViewItem))
            {
                return true;
            }

            var result = System.Windows.Forms.MessageBox.Show("IMPORTANT NOTE:" + Environment.NewLine +
                "You have chosen to save a route which already have the same type and variant stored in the route database!!!" + Environment.NewLine,
                "Save",
                MessageBoxButtons.OKCancel,
                MessageBoxIcon.Warning);

            if (result == DialogResult.Cancel)
            { 
                return false;   
            }
            return true;
        }

        /// <summary>
        /// Returns false only when the user answers No.
        /// </summary>
        private bool VerifyShouldSaveAsNewRoute(RouteListViewItem routeListViewItem)
        {
            var result = System.Windows.Forms.MessageBox.Show("IMPORTANT NOTE:" + Environment.NewLine +
                "This will NOT overwrite the existing route, but will create a new route next to it !!!" + Environment.NewLine + 
                "Do you want to save the route as a new route?",
                "Save As New Route",
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Question);

            if (result == DialogResult.No)
            {
                return false;
            }
            return true;
        }


        /// <summary>
        /// Unlike SaveRoute_CanExecute, this checks RouteToEdit rather than the parameter and does
        /// not require IsDirty, so an unchanged route can still be saved as a copy.
        /// </summary>
        private bool SaveRouteAsNewRoute_CanExecute(RouteListViewItem routeListViewItem)
        {
            return RouteToEdit != null && RouteToEdit.IsValidForSave();
        }

        /// <summary>
        /// Skips the save-as-new confirmation but still warns about a duplicate before raising
        /// Finished with SaveAndReload.
        /// </summary>
        private void SaveRoute(RouteListViewItem routeListViewItem)
        {
            ErrorMessage = string.Empty;
            if (!CheckForOtherRoute(routeListViewItem))
            {
                return;
            }

            OnFinished(
                new RouteEditFinishedEventArgs(AfterRouteEditAction.SaveAndReload, routeListViewItem));
        }


        /// <summary>
        /// A duplicate is any route with a different Id that matches departure, destination, Type
        /// and Variant. The Id test keeps the entry with the edited route's own Id out of the
        /// match. A null route counts as having no duplicate.
        /// </summary>
        private bool DoesOtherRouteExist(RouteListViewItem routeToEdit)
        {
            if (routeToEdit == null)
            {
                return false;
            }

            return Parent.Routes.Any(r => (r.Id != routeToEdit.Id 
                && r.DepartureAirport == routeToEdit.DepartureAirport
                && r.DestinationAirport == routeToEdit.DestinationAirport
                && r.Type == routeToEdit.Type
                && r.Variant == routeToEdit.Variant));
        }
        

        /// <summary>
        /// Checks the command parameter, not RouteToEdit: it must be non-null, modified and pass
        /// IsValidForSave.
        /// </summary>
        private bool SaveRoute_CanExecute(RouteListViewItem routeListViewItem)
        {
            return routeListViewItem != null && routeListViewItem.IsDirty && routeListViewItem.IsValidForSave();
        }
        
        /// <summary>
        /// Wraps the single route in a list for ValidateRoutes with the current user and navigation
        /// data; no return value is used here.
        /// </summary>
        private void ValidateRoute(RouteListViewItem routeListViewItem)
        {
            var validator = new RouteValidator();
            validator.ValidateRoutes(User, new List<RouteListViewItem> { routeListViewItem }, NavDataSet);
        }


        private bool ValidateRoute_CanExecute(RouteListViewItem routeListViewItem)
        {
            return routeListViewItem != null;
        }

        /// <summary>
        /// Asks for confirmation only when RouteToEdit is dirty, and No keeps the dialog open;
        /// otherwise Finished is raised with action None and no route.
        /// </summary>
        private void Cancel()
        {
            if (RouteToEdit.IsDirty)
            {
                var result =
                    System.Windows.Forms.MessageBox.Show(Strings.EditRouteView_CancelWhenRouteIsDirtyMessage,
                                                         Strings.EditRouteView_CancelWhenRouteIsDirtyMessageCaption,
                                                         MessageBoxButtons.YesNo);
                if (result == DialogResult.No)
                {
                    return;
                }
            }

            OnFinished(new RouteEditFinishedEventArgs(AfterRouteEditAction.None, null));
        }

        /// <summary>
        /// The aircraft name is saved before notifying. The event is copied to a local so that an
        /// unsubscribe between the null check and the call cannot make it null.
        /// </summary>
        private void OnFinished(RouteEditFinishedEventArgs args)
        {
            TrySaveLastUsedAircraft();

            var finished = Finished;
            if (finished != null)
            {
                finished(this, args);
            }
        }

        private bool Cancel_CanExecute()
        {
            return true;
        }

        private bool _isCreateRouteInProgress;

        /// <summary>
        /// The airport fields are editable only while a new route is being created; for an existing
        /// route they are read-only.
        /// </summary>
        public bool ShouldDepAndDestFieldsBeReadOnly
        {
            get
            {
                return !IsCreateRouteInProgress;
            }
        }

        public bool ShouldDepAndDestFieldsBeEnabled
        {
            get
            {
                return IsCreateRouteInProgress;
            }
        }

        private bool IsCreateRouteInProgress
        {
            get
            {
                return _isCreateRouteInProgress;
            }
            set
            {
                _isCreateRouteInProgress = value;
                RaisePropertyChanged("IsCreateRouteInProgress");
                // The two derived flags have no setters of their own, so their change
                // notifications are raised here whenever the mode changes.
                RaisePropertyChanged(() => ShouldDepAndDestFieldsBeReadOnly);
                RaisePropertyChanged(() => ShouldDepAndDestFieldsBeEnabled);
            }
        }


        private ASLog GetLogger()
        {
            return ASLogManager.Instance.GetLogger(typeof(EditRouteViewModel));
        }

        /// <summary>
        /// Reading each command property also creates any command not yet built; this runs on every
        /// RouteToEdit property change.
        /// </summary>
        public void RaiseAllCanExecuteChanged()
        {
            SaveRouteCommand.RaiseCanExecuteChanged();
            SaveAsNewRouteCommand.RaiseCanExecuteChanged();
            CancelCommand.RaiseCanExecuteChanged();
            ValidateRouteCommand.RaiseCanExecuteChanged();
        }

        #region Implementation of IDataErrorInfo

        /// <summary>
        /// Only InitialFlightlevelString is checked: empty text gives the required message, and a
        /// stored level of 0 or below gives the second. Every other column returns null, meaning no
        /// error.
        /// </summary>
        string IDataErrorInfo.this[string columnName]
        {
            get
            {
                if (columnName == "InitialFlightlevelString")
                {
                    if (string.IsNullOrEmpty(InitialFlightlevelString))
                    {
                        return "FL/DEST is required";
                    }
                    // Reached only with a non-empty string, which the getter returns only when
                    // InitialFlightlevel is not null.
                    if (((ASFlightLevel)RouteToEdit.InitialFlightlevel).Level <= 0)
                    {
                        return "FL/DEST must be higher than 0";
                    }
                }
                return null;
            }
        }

        /// <summary>
        /// No object-level error is ever reported.
        /// </summary>
        string IDataErrorInfo.Error
        {
            get
            {
                return null;
            }
        }

        #endregion
    }
}
