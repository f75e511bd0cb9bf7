/*
 * Backs the airport information view: it loads the airport list for a date, looks up one airport
 * by a four-character search string, saves edits, produces PDFs and maintains the airport's
 * contacts through popups. Data comes from IDataAccessManager. Failures become warning or error
 * lists, and assigning WarningFeedback or ErrorFeedback posts each entry to the shared banner
 * messenger. ModuleMode decides how it starts: in module mode BuildUpViewModel uses the current
 * UTC time, while a child window needs SetInitialICAOCode and SetDateTime called first and then
 * searches at once. Contact popups report back through ContactPopupClosing, which is subscribed
 * just before each popup is raised.
 */
using SelnoTix.FlightPlanningViewBaseClasses;
using CErrorController;
using MvvmFoundation;
using MvvmFoundation.ModuleIntegration;
using MvvmFoundation.PopupHandling.Enums;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Linq.Expressions;
using System.Windows;
using WPFModule.AirportInformation.PopupHandling;
using WPFModule.AirportInformation.Resources;
using WPFModule.AirportInformation.Services;

namespace WPFModule.AirportInformation.ViewModels
{
    public class AirportInformationViewModel : NotifyPropertyChanged, IViewModel, IViewModelWithBannerMessages, IViewModelWithModuleMode
    {
        public const CInfoErrorController.ErrorLevel ErrorLevelCritical = CInfoErrorController.ErrorLevel.CRITICAL;
        public const CInfoErrorController.ErrorLevel ErrorLevelWarning = CInfoErrorController.ErrorLevel.WARNING;

        #region fields
        /// <summary>
        /// SetInitialICAOCode writes this field directly, bypassing the property setter, so no
        /// search runs until BuildUpViewModel.
        /// </summary>
        private string _searchString;
        /// <summary>
        /// Null until SetDateTime sets it, or until BuildUpViewModel sets it in module mode.
        /// GetAllAirports reads its Value.
        /// </summary>
        private DateTime? _dateTime;
        private AirportInformationData _displayedAirport;
        private readonly IPopupHandler _popupHandler;
        private readonly ExitHandler _exitHandler;
        private readonly IDataAccessManager _dataAccessManager;
        private List<string> _warningFeedback;
        private List<string> _errorFeedback;
        #region contact related
        private Contact _selectedContact;
        #endregion contact related
        #endregion fields

        #region constructor
        public AirportInformationViewModel(IDataAccessManager service, IPopupHandler popupHandler, ExitHandler exitHandler)
        {
            _dataAccessManager = service;
            _popupHandler = popupHandler;
            _exitHandler = exitHandler;
        }
        #endregion constructor

        #region public properties
        public BannerViewModel BannerViewModel
        {
            get { return ExternalsLocator.BannerMessenger.Banner; }
        }

        public string SearchString
        {
            get { return _searchString; }
            set
            {
                // A search runs only when Set reports a change and the new value has exactly four
                // characters. Typing A, AB and ABC does nothing; ABCD starts the search.
                if (Set(() => SearchString, ref _searchString, value) && CommandSearchForAirportCanExecute())
                {
                    CommandSearchForAirportExecute();
                }
            }
        }

        public AirportInformationData DisplayedAirport
        {
            get { return _displayedAirport; }
            set
            {
                Set(() => DisplayedAirport, ref _displayedAirport, value);
            }
        }

        public EModuleMode ModuleMode { get; internal set; }

        public List<string> WarningFeedback
        {
            get
            {
                return _warningFeedback;
            }
            set
            {
                // The loop runs on every assignment, whatever Set reports, so assigning a list
                // posts all of its entries. A null or empty list posts nothing.
                Set<List<string>>(() => WarningFeedback, ref _warningFeedback, value);
                if (_warningFeedback != null && _warningFeedback.Any())
                {
                    foreach (string warningString in _warningFeedback)
                    {
                        ExternalsLocator.BannerMessenger.NotifyErrorFeedback(ErrorLevelWarning, warningString);
                    }
                }
            }
        }

        public List<string> ErrorFeedback
        {
            get
            {
                return _errorFeedback;
            }
            set
            {
                Set<List<string>>(() => ErrorFeedback, ref _errorFeedback, value);
                if (_errorFeedback != null && _errorFeedback.Any())
                {
                    foreach (string errorString in _errorFeedback)
                    {
                        // Errors are posted at the critical level with an Airport Information
                        // prefix, while warnings are posted at the warning level unchanged.
                        ExternalsLocator.BannerMessenger.NotifyErrorFeedback(ErrorLevelCritical, string.Format("Airport Information: {0}", errorString));
                    }
                }
            }
        }

        #region contact related
        public Contact SelectedContact
        {
            get { return _selectedContact; }
            set
            {
                Set(() => SelectedContact, ref _selectedContact, value);
            }
        }

        #endregion contact related
        #endregion public properties

        #region public functions

        public void BuildUpViewModel()
        {
            // A child window cannot start without the date and initial code from SetDateTime and
            // SetInitialICAOCode. Each missing value throws ArgumentNullException naming the
            // field.
            if (ModuleMode == EModuleMode.PPSChildWindow)
            {
                if (_dateTime == null)
                {
                    throw new ArgumentNullException(nameof(_dateTime));
                }

                if (_searchString == null)
                {
                    throw new ArgumentNullException(nameof(_searchString));
                }
            }

            if (ModuleMode == EModuleMode.PPSModule)
            {
                _dateTime = DateTime.UtcNow;
            }

            // The airport list is loaded before the first search of a child window.
            GetAllAirports();

            // The initial code triggers a search only if it has four characters; otherwise
            // DisplayedAirport stays null.
            if (ModuleMode == EModuleMode.PPSChildWindow && CommandSearchForAirportCanExecute())
            {
                CommandSearchForAirportExecute();
            }
        }

        internal void GetAirportInformation(string searchString)
        {
            List<string> warnings = new List<string>();
            // If the lookup throws, DisplayedAirport keeps its previous value and the exception
            // message becomes a warning. The finally block assigns the list even when it is empty.
            try
            {
                DisplayedAirport = _dataAccessManager.GetAirportInformation(searchString);
            }
            catch (Exception ex)
            {
                warnings.Add(ex.Message);
            }
            finally
            {
                WarningFeedback = warnings;
            }
        }

        internal void GetAllAirports()
        {
            List<string> errorList = new List<string>();
            try
            {
                // The airport list is not kept here; only the out error list is used, and its
                // entries go to ErrorFeedback.
                _dataAccessManager.GetAirportList(_dateTime.Value, out errorList);
            }
            catch (Exception ex)
            {
                // The out argument may already have been overwritten, possibly with null, before
                // the exception, so the list is recreated when needed.
                if (errorList == null)
                {
                    errorList = errorList = new List<string>();
                }
                errorList.Add(ex.Message);
            }
            finally
            {
                ErrorFeedback = errorList;
            }
        }

        public void TearDownViewModel()
        {
            //ignored
        }

        #endregion public functions

        #region internal functions

        internal void SetInitialICAOCode(string initialIcaoCode)
        {
            _searchString = initialIcaoCode;
        }

        internal void SetDateTime(DateTime dateTime)
        {
            _dateTime = dateTime;
        }
        
        #endregion internal functions

        #region commands

        public SyncCommand CommandSearchForAirport
        {
            get
            {
                // Each read builds a new command object wrapping the same execute and can-execute
                // methods. The other command properties below work the same way.
                return new SyncCommand(CommandSearchForAirportExecute, CommandSearchForAirportCanExecute);
            }
        }

        private bool CommandSearchForAirportCanExecute()
        {
            return SearchString?.Length == 4;
        }

        internal void CommandSearchForAirportExecute()
        {
            // Unsaved edits on the current airport are offered for saving before the lookup.
            // Answering No drops them once the lookup assigns a new DisplayedAirport.
            if(CommandSaveChangesCanExecute())
            {
                if(_popupHandler.ShowMessageBoxYesNo(LocalizedText.ChangesHasBeenDetected, LocalizedText.WouldYouLikeToSaveChanges) == MessageBoxResult.Yes)
                {
                    CommandSaveChangesExecute();
                }
            }

            GetAirportInformation(SearchString);

            // Checked after the lookup. If the lookup threw, the previous airport stays, and this
            // reports not-found only when no airport was displayed.
            if (DisplayedAirport == null)
            {
                ExternalsLocator.BannerMessenger.NotifyNoAirportFound(SearchString?.ToUpper());
            }
        }

        public SyncCommand CommandGeneratePDF
        {
            get
            {
                return new SyncCommand(CommandGeneratePDFExecute, CommandGeneratePDFCanExecute);
            }
        }

        public bool CommandGeneratePDFCanExecute()
        {
            return DisplayedAirport != null;
        }

        public void CommandGeneratePDFExecute()
        {
            List<string> warnings = new List<string>();
            // Warnings are posted whether or not a path came back, and a null or blank path opens
            // nothing.
            string path = _dataAccessManager.GetAirportInformationPDF(DisplayedAirport, out warnings);
            WarningFeedback = warnings;
            if (!string.IsNullOrWhiteSpace(path))
            {
                Process.Start(path);
            }
        }

        public SyncCommand CommandGenerateAcuKwikPDF
        {
            get
            {
                return new SyncCommand(CommandGenerateAcuKwikPDFExecute, CommandGenerateAcuKwikPDFCanExecute);
            }
        }

        internal bool CommandGenerateAcuKwikPDFCanExecute()
        {
            return DisplayedAirport != null;
        }

        internal void CommandGenerateAcuKwikPDFExecute()
        {
            List<string> warnings = new List<string>();
            string path = _dataAccessManager.GetAcuKwikAsPDF(DisplayedAirport, out warnings);
            WarningFeedback = warnings;
            if (!string.IsNullOrWhiteSpace(path))
            {
                Process.Start(path);
            }
        }

        public SyncCommand CommandCloseWindow
        {
            get
            {
                return new SyncCommand(CommandCloseWindowExecute, CommandCloseWindowCanExecute);
            }
        }

        /// <summary>
        /// Closing is offered only in a child window; RaiseExit hands this view model to the exit
        /// handler.
        /// </summary>
        private bool CommandCloseWindowCanExecute()
        {
            return ModuleMode == EModuleMode.PPSChildWindow;
        }

        private void CommandCloseWindowExecute()
        {
            _exitHandler.RaiseExit(this);
        }

        public SyncCommand CommandSaveChanges
        {
            get
            {
                return new SyncCommand(CommandSaveChangesExecute, CommandSaveChangesCanExecute);
            }
        }

        internal bool CommandSaveChangesCanExecute()
        {
            // False when no airport is displayed.
            return (DisplayedAirport?.IsDirty() ?? false);
        }

        internal void CommandSaveChangesExecute()
        {
            List<string> warnings = new List<string>();
            // The returned object replaces the displayed one. Warnings take precedence: the saved
            // message is posted only when there are no warnings and an airport came back.
            DisplayedAirport = _dataAccessManager.SaveAirportInformation(DisplayedAirport, out warnings);
            if ((warnings != null) && warnings.Any())
            {
                WarningFeedback = warnings;
            }
            else if (DisplayedAirport != null)
            {
                ExternalsLocator.BannerMessenger.NotifyAirportSaved(_displayedAirport.Name);
            }
        }

        #region contact related
        public SyncCommand CommandCreateContact
        {
            get
            {
                return new SyncCommand(CommandCreateContactExecute, CommandCreateContactCanExecute);
            }
        }

        internal bool CommandCreateContactCanExecute()
        {
            return DisplayedAirport != null;
        }

        internal void CommandCreateContactExecute()
        {
            SelectedContact = null;
            // The handler is subscribed before the popup is raised so its closing result reaches
            // ContactPopupClosing, which removes the handler again.
            _popupHandler.ContactPopupClosing += ContactPopupClosing;
            _popupHandler.RaiseCreateContact(_dataAccessManager.CreateContact());
        }



        public SyncCommand CommandUpdateContact
        {
            get
            {
                return new SyncCommand(CommandUpdateContactExecute, CommandUpdateContactCanExecute);
            }
        }

        private bool CommandUpdateContactCanExecute()
        {
            return SelectedContact != null;
        }

        public void CommandUpdateContactExecute()
        {
            _popupHandler.ContactPopupClosing += ContactPopupClosing;
            // The popup edits a clone, so the displayed contact changes only when the popup closes
            // with Ok and ContactPopupClosing copies the fields back.
            Contact contactToBeUpdated = SelectedContact.Clone();
            _popupHandler.RaiseUpdateContact(contactToBeUpdated);
        }


        #endregion contact related
        #endregion commands

        #region contact related
        internal bool ContactPopupClosing(EPopupMode mode, EPopupResult result, IContact data)
        {
            // Unsubscribing first means each raised popup delivers one callback, so repeated opens
            // do not stack handlers. Every path returns true.
            _popupHandler.ContactPopupClosing -= ContactPopupClosing;
            if (mode == EPopupMode.None || result == EPopupResult.None)
            {
                return true;
            }

            if(result == EPopupResult.Canceled)
            {
                return true;
            }

            // Delete removes the selected contact, not the object the popup passed back.
            if (mode == EPopupMode.Delete && result == EPopupResult.Ok)
            {
                DisplayedAirport.RemoveContact(SelectedContact);
            }

            if (mode == EPopupMode.Add && result == EPopupResult.Ok)
            {
                DisplayedAirport.AddContact((Contact)data);
            }
            else if (mode == EPopupMode.Update && result == EPopupResult.Ok)
            {
                // The matching contact is found with Equals against the selection and updated in
                // place, field by field; the clone itself is never inserted.
                foreach (Contact existingContact in DisplayedAirport.Contacts)
                {
                    if (existingContact.Equals(SelectedContact))
                    {
                        existingContact.Header = data.Header;
                        existingContact.Name = data.Name;
                        existingContact.Phone = data.Phone;
                        existingContact.Mobile = data.Mobile;
                        existingContact.Fax = data.Fax;
                        existingContact.Email = data.Email;
                        existingContact.Remarks = data.Remarks;
                        //descirbed in https://stackoverflow.com/questions/1441045/mvvm-light-viewmodelbase-how-do-i-fire-propertychanged-for-another-object-when
                        RaisePropertyChanged(() => SelectedContact);
                    }
                }
            }

            // Every Ok result ends with the selection cleared.
            SelectedContact = null;
            return true;
        }
        #endregion contact
    }
}
