/*
 * Drives the Dispatch ribbon and panel for one flight. It decides when the flight may be uploaded
 * to CrewBriefing and/or Amexsy, runs those uploads, and keeps the flight-log PDF preview,
 * loadsheet, RAIM prediction, driftdown and ATC views in step with the flight data controller
 * given to the constructor. Flight data is read from and written to that controller, and the class
 * reacts to the controller's events in Update and in a FlightSpecificationChanged handler.
 * CanDispatch is the central gate: an ordered chain of checks that records the first failing
 * reason, with ShouldIgnore flags letting the user accept specific warnings. PDF regeneration is
 * serialized by a busy flag and a restart flag under m_PDFLock, so requests that arrive during a
 * run collapse into a single rerun.
 */
using System;
using System.ComponentModel;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Controller.DataController;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Controller.FlightDataController.AmexsyUpload;
using SelnoTix.Controller.FlightDataController.Exceptions;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses;
using SelnoTix.Domain.ASFlight.Entity.FlightCalculation;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Domain.ASFlight.Entity.FlightValidation;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator.Validation;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASRoute;
using SelnoTix.FlightPlanning.Enums;
using SelnoTix.FlightPlanning.View;
using SelnoTix.FlightPlanning.ViewModel.AdequateAirports;
using SelnoTix.FlightPlanningViewBaseClasses;
using SelnoTix.FlightPlanningViewBaseClasses.Enums;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.FlightPlanningViewBaseClasses.Validation;
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.UIInfrastructure.Ribbon;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.ASConfirmationDialog;
using SelnoTix.UIUtilities.ASMultiProgressBar;
using SelnoTix.UIUtilities.PDFViewer.TelerikPdfViewer;
using SelnoTix.UIUtilities.Preview_Control;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASAviationCodes.ICAO;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.WelnoRex;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using ConfigurationUtilities;
using CErrorController;
using Infrastructure;
using Infrastructure.Utility;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using GalaSoft.MvvmLight.Threading;
using TelemetryController;

namespace SelnoTix.FlightPlanning.ViewModel
{
    /// <summary>
    /// ViewModel for Dispatch Ribbon
    /// </summary>
    public class DispatchViewModel : ASViewModelBase, IObserver, IGuideEnabledViewModel, IPreviewEnabledViewModel
    {
        /// <summary>
        /// One logger shared by all instances; the grid-MORA, TLR, MEL, OAT and upload paths write
        /// their diagnostic and error entries to it.
        /// </summary>
        private static readonly ASLog s_Log = ASLogManager.Instance.GetLogger(typeof (DispatchViewModel));        

        /// <summary>
        /// Starts collapsed and is switched to Visible only by DispatchFlightToAmexsy when the NM
        /// validation of the flight log fails.
        /// </summary>
        private Visibility m_FlightplanValidationVisibility = Visibility.Collapsed;

        private Visibility _ETPRequiredAdditionalFuelShowWarning;
        /// <summary>
        /// Backing flag for the user's acceptance of the ETP additional-fuel warning.
        /// ETPRequiredAdditionalFuelNoWarning and so CanDispatch treat the warning as passed while
        /// it is true.
        /// </summary>
        private bool _shouldIgnoreETPRequiredAdditionalFuelWarning;
        public Visibility ETPRequiredAdditionalFuelShowWarning
        {
            get { return _ETPRequiredAdditionalFuelShowWarning; }
            set { Set(() => ETPRequiredAdditionalFuelShowWarning, ref _ETPRequiredAdditionalFuelShowWarning, value); }
        }

        public bool ShouldIgnoreETPRequiredAdditionalFuelWarning
        {
            get { return _shouldIgnoreETPRequiredAdditionalFuelWarning; }
            // Every ShouldIgnore setter follows the same pattern: store the flag, re-query the
            // can-execute state of all dispatch commands because CanDispatch reads the flag, then
            // notify the controller's observers with RequestGuideItemValidation so the guide item
            // is validated again.
            set
            {
                Set(() => ShouldIgnoreETPRequiredAdditionalFuelWarning, ref _shouldIgnoreETPRequiredAdditionalFuelWarning, value);
                RaiseCanExecuteChangedForAllDispatchCommands();
                //invalidate guide item
                m_FlightDataController.NotifyObservers(CFlightDataController.RequestGuideItemValidation);
            }
        }

        /// <summary>
        /// Constant false, so the icon of the ETP warning box is never shown, whatever the warning
        /// state.
        /// </summary>
        public bool ShowETPRequiredAdditionalFuelWarningBoxIcon { get { return false; } }

        public string ETPRequiredAdditionalFuelWarning
        {
            get { return Strings.DispatchView_ETPAdditionalFuelRequire_WarningBox; }
        }

        private Visibility _melValidationShow;

        public Visibility MelValidationShow
        {
            get { return _melValidationShow; }
            set { Set(() => MelValidationShow, ref _melValidationShow, value); }
        }

        private bool _shouldIgnoreInvalidMel;
        public bool ShouldIgnoreInvalidMel
        {
            get { return _shouldIgnoreInvalidMel; }
            set
            {
                Set(() => ShouldIgnoreInvalidMel, ref _shouldIgnoreInvalidMel, value);
                RaiseCanExecuteChangedForAllDispatchCommands();
                //invalidate guide item
                m_FlightDataController.NotifyObservers(CFlightDataController.RequestGuideItemValidation);
            }
        }

        private Visibility _oatValidationShow;

        public Visibility OatValidationShow
        {
            get { return _oatValidationShow; }
            set { Set(() => OatValidationShow, ref _oatValidationShow, value); }
        }

        private bool _shouldIgnoreInvalidOat;
        public bool ShouldIgnoreInvalidOat
        {
            get { return _shouldIgnoreInvalidOat; }
            set
            {
                Set(() => ShouldIgnoreInvalidOat, ref _shouldIgnoreInvalidOat, value);
                RaiseCanExecuteChangedForAllDispatchCommands();
                //invalidate guide item
                m_FlightDataController.NotifyObservers(CFlightDataController.RequestGuideItemValidation);
            }
        }

        private Visibility _UniqueValuesNotChangedShowWarning;

        public Visibility UniqueValuesNotChangedShowWarning
        {
            get { return _UniqueValuesNotChangedShowWarning; }
            set { Set(() => UniqueValuesNotChangedShowWarning, ref _UniqueValuesNotChangedShowWarning, value); }
        }

        /// <summary>
        /// Null-safe: when the controller or its flight specification is missing, the
        /// null-conditional chain yields null, which is not true, so the property reports false.
        /// CanDispatch and IsUniqueValuesChanged then both treat the flight as unchanged and block
        /// dispatch.
        /// </summary>
        public bool UniqueValuesChanged
        {
            get
            {
                if(m_FlightDataController?.FlightSpec?.UniqueValuesChanged() == true)
                {
                    return true;
                }

                return false;
            }
        }

        private Visibility _tlReportValidationShow;
        public Visibility TlReportValidationShow
        {
            get { return _tlReportValidationShow; }
            set { Set(() => TlReportValidationShow, ref _tlReportValidationShow, value); }
        }

        public bool _shouldIgnoreInvalidTlReport;
        public bool ShouldIgnoreInvalidTlReport
        {
            get { return _shouldIgnoreInvalidTlReport; }
            set
            {
                Set(() => ShouldIgnoreInvalidTlReport, ref _shouldIgnoreInvalidTlReport, value);
                RaiseCanExecuteChangedForAllDispatchCommands();
                //invalidate guide item
                m_FlightDataController.NotifyObservers(CFlightDataController.RequestGuideItemValidation);
            }
        }

        private Visibility _enrouteTerrainAnalysisReportValidationShow;
        public Visibility EnrouteTerrainAnalysisReportValidationShow
        {
            get { return _enrouteTerrainAnalysisReportValidationShow; }
            set { Set(() => EnrouteTerrainAnalysisReportValidationShow, ref _enrouteTerrainAnalysisReportValidationShow, value); }
        }

        public bool _shouldIgnoreInvalidEnrouteTerrainAnalysisReport;

        public bool ShouldIgnoreInvalidEnrouteTerrainAnalysisReport
        {
            get { return _shouldIgnoreInvalidEnrouteTerrainAnalysisReport; }
            set
            {
                Set(() => ShouldIgnoreInvalidEnrouteTerrainAnalysisReport, ref _shouldIgnoreInvalidEnrouteTerrainAnalysisReport, value);
                RaiseCanExecuteChangedForAllDispatchCommands();
                //invalidate guide item
                m_FlightDataController.NotifyObservers(CFlightDataController.RequestGuideItemValidation);

            }
        }

        /// <summary>
        /// Placeholder header that the constructor replaces with "Flightlog" before the preview
        /// item, which copies it, is created.
        /// </summary>
        protected string m_Header = "???";
        private FlightATCInfoWrap m_FlightATCInfoWrap;
        /// <summary>
        /// Raised only after the user confirms the manual-ATC-edit dialog. The subscriber is
        /// expected to open the manual ATC editor; OnClose clears every handler.
        /// </summary>
        public event EventHandler EditATCManuallyClicked;
        private RelayCommand m_AddAFTNAddressCommand;
        private RelayCommand m_SendToAmexsyTestCommand;
        private RelayCommand m_SendToAmexsyCommand;
        private RelayCommand m_EditATCCommand;
        private RelayCommand m_CancelAmexsyUploadCommand;
        private bool m_ShowAmexsyDispatch;
        private string m_NMValidationText;
        /// <summary>
        /// Holds the context group returned by CreateRibbon. The group is created collapsed, so its
        /// visibility is left to whoever shows it.
        /// </summary>
        private ASRibbonContextPageGroup m_DispatchRibbonGroup;
        /// <summary>
        /// Last reason CanDispatch recorded for refusing dispatch; NotSet after a passing
        /// evaluation.
        /// </summary>
        private ECanDispatchStatus _whyCantIDispatch;
        private Visibility _GridMoraValidationShowWarning;
        private bool _shouldIgnoreGridMoraValidation;
        private Visibility _signatureValidationShow;
        private bool _shouldIgnoreSignature;
        /// <summary>
        /// Id of the error notification sent when the signature file is missing, so the next
        /// signature choice can withdraw it. Guid.Empty means no notification is outstanding.
        /// </summary>
        private Guid m_LastWarningMessageUploadWithSignature = Guid.Empty;
        /// <summary>
        /// The two upload flags act as a pair of radio buttons: setting one to true clears the
        /// other's backing field directly, so no change notification is raised for the cleared one.
        /// </summary>
        private bool _uploadWithSignature;
        private bool _uploadWithoutSignature;
        private object m_AddressLockObject = new object();

        public DispatchViewModel(CFlightDataController controller, FlightEnvelopeViewModel envelopeViewModel, IModule module)
        {
            // Only the controller is checked; a null envelope view model or module is accepted
            // here and fails later where it is used.
            if (controller == null)
            {
                throw new ArgumentNullException();
            }
            m_module = module;
            m_FlightDataController = controller;
            m_Header = "Flightlog";
            m_FlightEnvelopeViewModel = envelopeViewModel;
            // Every warning banner starts collapsed. The validation helpers make a banner Visible
            // only once their check actually fails.
            TlReportValidationShow = Visibility.Collapsed;
            EnrouteTerrainAnalysisReportValidationShow = Visibility.Collapsed;
            MelValidationShow = Visibility.Collapsed;
            OatValidationShow = Visibility.Collapsed;
            UniqueValuesNotChangedShowWarning = Visibility.Collapsed;
            ETPRequiredAdditionalFuelShowWarning = Visibility.Collapsed;
            GridMoraValidationShowWarning = Visibility.Collapsed;
            SignatureValidationShow = Visibility.Collapsed;
            // Runs after the fields above are set because the initializer reads the controller's
            // user configuration and flight specification.
            InitializeDispatchViewModel();
        }

        private bool m_IsDispatcherNameEnabled;
        private void InitializeDispatchViewModel()
        {
            // Feature flags are read once here. Later configuration changes do not reach the
            // dispatcher-name or URF visibility and editability properties of this instance.
            var features = ConfigurationHelper.GetConfiguration(m_FlightDataController.User).Features;

            // The dispatcher name is user-editable only when automatic log-in is disabled.
            m_IsDispatcherNameEnabled = features.AutoLogInSettings == AutoLogInSettings.Disabled;
            m_URFMilitaryIdVisible = features.URFMilitaryIdVisibleBool;
            m_URFMilitaryIdEditable = features.URFMilitaryIdEditableBool;
            m_URFIdVisible = features.URFIdVisibleBool;
            m_URFIdEditable = features.URFIdEditableBool;
            m_URFIdFieldName = features.URFIdFieldName;

            if(features.SignatureSetting != SignatureSettings.Disabled)
            {
                // Signature is displayed and we are to default it in dispatch
                SignatureValidationShow = Visibility.Visible;
                // Before the user chooses, the sign-off method is set to the not-ready state so
                // that an untouched flight never goes out marked as signed.
                m_FlightDataController.FlightSpec.SignatureSignoffMethod = ESignatureSignoffMethodType.UploadedWithSignatureButPilotNotReady; //default to no signature
                if(ConfigurationHelper.GetConfiguration(m_FlightDataController.User).Features.SignatureSetting == SignatureSettings.Required)
                {
                    // With the Required setting, the setter checks that the signature file exists.
                    // On success it also sets ShouldIgnoreSignature to true, which clears the
                    // signature gate in CanDispatch.
                    UploadWithSignature = true;
                }
            }
            else
            {
                // Do not show signature validation.
                // When we do not show it, the dispatchvalidation should not be invalidated due to not having one
                _shouldIgnoreSignature = true;
            }

            // Subscribing before the first RefreshPreview makes sure the PDF completion and
            // failure events of that first generation reach Update.
            SubscribeToEvents();
            RefreshPreview();
            // A PDF flight-log exception ends the current generation: both PDF flags are cleared,
            // so no queued rerun starts, and the preview is told that no data is available. This
            // handler sets the flags without taking m_PDFLock.
            m_FlightDataController.RegisterForExceptionNotification<ASFlightDataControllerPDFFlightLogException>(
                        ex =>
                        {
                            m_IsGeneratingPdf = false;
                            m_ShouldRestartPdfGeneration = false;
                            PreviewItem.SignalDataNotAvailable();
                            CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning,
                                ErrorStrings.WARN_PDF_FLIGHTLOG_FAILURE, m_FlightDataController?.FlightSpec?.UniqueId);
                        });

            InitializeSubViewModels();

            m_FlightPlanningCommonCommands =
                new FlightPlanningCommonCommands(m_FlightDataController);

            // The test and live Amexsy commands only open the confirmation panel. They set the
            // test-only flag first because the ShowAmexsyDispatch setter raises change
            // notifications for ShouldOnlyFileToTestAddresses and FilingToMessage, which read it.
            // The real upload is DispatchFlightToAmexsyCommand.
            m_SendToAmexsyTestCommand = new RelayCommand(() =>
            {
                m_ShouldOnlyFileToTestAddresses = true;
                ShowAmexsyDispatch = true;
            }, CanDispatchToAmexsyTest);

            m_SendToAmexsyCommand = new RelayCommand(() =>
            {
                m_ShouldOnlyFileToTestAddresses = false;
                ShowAmexsyDispatch = true;
            }, CanDispatchToAmexsy);

            // The combined command uploads to CrewBriefing and then opens the Amexsy confirmation
            // in live mode through the optional arguments of DispatchFlightToCB. It shares the
            // Amexsy gate, so it is enabled only when Amexsy filing is also allowed.
            m_DispatchFlightToCBAndAmexsyCommand = new RelayCommand(() => { DispatchFlightToCB(false, true); }, CanDispatchToAmexsy);
            m_DispatchFlightToAmexsyCommand = new RelayCommand(DispatchFlightToAmexsy, CanDispatchToAmexsy);

            m_ShowAdequateAirportsCommand = new RelayCommand(ShowAdequateAirports, ShowAdequateAirportsCanExecute);
            // Reading the property here creates the lazily built edit command, and raising the
            // event makes bound controls query the plugin-and-dispatch condition at once.
            EditATCCommand.RaiseCanExecuteChanged();
        }

        private void InitializeSubViewModels()
        {

            m_ATCViewModel = CreateATCInfoViewModel();

            m_RaimPredictionController = new CRaimPredictionController(m_FlightDataController);

            // The loadsheet commands depend on the envelope preview, so their can-execute state is
            // re-queried whenever that preview's visibility changes.
            GetEnvelopeViewModel().PreviewItem.IsVisibleChanged += (o, e) =>
            {
                UploadLoadSheetCommand.RaiseCanExecuteChanged();
                PrintLoadSheetCommand.RaiseCanExecuteChanged();
            };
            m_AdequateAirportsSelectorViewModel = CreateAdequateAirportsSelectorViewModel();

            // The driftdown lambda reads m_DriftdownViewModel when it runs rather than when it is
            // built, so creating the command before the view model is assigned below still reaches
            // the instance.
            m_ShowDefaultDriftdownCommand = new RelayCommand(
                () =>
                {
                    // ShowDefaultDriftdown runs on a thread-pool task so the UI thread is not
                    // blocked while it calculates.
                    Task.Run(async () =>
                    {
                        await m_DriftdownViewModel.ShowDefaultDriftdown().ConfigureAwait(false);
                    });
                }, CanExecuteEnrouteTerrainAnalysis);

            m_ShowAdvancedDriftdownCommand = new RelayCommand(() =>
            {
                m_DriftdownViewModel.ShowAdvancedDriftdown();
            });
            m_DriftdownViewModel = new DriftdownViewModel(m_FlightDataController);
        }


        protected ATCInfoViewModel CreateATCInfoViewModel()
        {
            // Returns null when there is no flight specification yet, so later users of
            // ATCViewModel must cope with a null view model.
            if (m_FlightDataController?.FlightSpec == null)
            {
                return null;
            }
            return new ATCInfoViewModel(m_FlightDataController);
        }

        private bool ShowAdequateAirportsCanExecute()
        {
            return true;
        }

        private void ShowAdequateAirports()
        {
            AdequateAirportsSelectorViewModel.ShowAdequateAirportSelectorWindow = true;
        }

        public FlightATCInfoWrap ATCInfoWrapContent
        {
            get
            {
                // The wrap view is built lazily and only once the flight specification is valid.
                // Until then the getter returns null, and afterwards it keeps returning the same
                // instance unless the setter replaces it.
                if (m_FlightDataController.FlightSpec.IsValid && m_FlightATCInfoWrap == null)
                {
                    m_FlightATCInfoWrap = GetATCInfoWrapView();
                }

                return m_FlightATCInfoWrap;
            }

            set
            {
                m_FlightATCInfoWrap = value;
                RaisePropertyChanged(() => ATCInfoWrapContent);
            }
        }

        private FlightATCInfoWrap GetATCInfoWrapView()
        {       
            var view = new FlightATCInfoWrap();
            var viewModel = GetATCViewModel();

            // The editable ATC section starts expanded when the departure or the destination
            // airport is user-defined, so those entries are visible without an extra click.
            viewModel.IsEditableATCInfoExpanded = viewModel.IsDepartureAirportUserDefined ||
                                                  viewModel.IsDestinationAirportUserDefined;

            view.DataContext = viewModel;
            return view;
        }

        private void m_controller_FlightSpecificationChanged(object sender, EventArgs e)
        {
            // The handler may run off the UI thread, so command re-queries and property
            // notifications are queued to the UI dispatcher. The ATC flight-rule update after the
            // queued block runs right away on the calling thread, usually before the queued work.
            DispatcherHelper.UIDispatcher.BeginInvoke(
                new Action(
                    () =>
                    {
                        RaiseCanExecuteChangedForAllDispatchCommands();
                        PrintLoadSheetCommand.RaiseCanExecuteChanged();
                        RaisePropertyChanged(() => IsPartOfFlightVFR);
                        RaisePropertyChanged(() => ShouldUploadFMS);
                        RaisePropertyChanged(() => ETPRequiredAdditionalFuelWarning);
                        RaisePropertyChanged(() => IsUploadSETEnabled);
                        RaisePropertyChanged(() => ATCFPLPreviewText);
                    }));

            ATCViewModel.UpdateSelectedFlightRules(m_FlightDataController.FlightSpec.FlightRules);
        }

        /// <summary>
        /// Raises the CanExecutedChanged event for all commands of type <see cref="RelayCommand"/> for all dispatch actions:
        /// "Upload to Amexsy", "Upload to CrewBriefing", "Upload to Amexsy and CB" and Test Amexsy upload
        /// </summary>
        private void RaiseCanExecuteChangedForAllDispatchCommands()
        {
            // Null-conditional calls let this run while the commands are still being built in
            // InitializeDispatchViewModel and after OnClose has nulled some of them.
            SendToAmexsyCommand?.RaiseCanExecuteChanged();
            DispatchFlightToCBCommand?.RaiseCanExecuteChanged();
            DispatchFlightToCBAndAmexsyCommand?.RaiseCanExecuteChanged();
            DispatchFlightToAmexsyCommand?.RaiseCanExecuteChanged();
            SendToAmexsyTestCommand?.RaiseCanExecuteChanged();
        }

        protected virtual void OnEditATCManuallyClicked(EventArgs e)
        {
            EditATCManuallyClicked?.Invoke(this, e);
        }

        public RelayCommand EditATCCommand
        {
            get
            {
                if (m_EditATCCommand == null)
                {
                    // Built on first access. Its can-execute needs both the ICAO plugin module to
                    // be registered and CanDispatch to pass.
                    m_EditATCCommand = new RelayCommand(EditInICAOFlightPlanning, EditInICAOFlightPlanning_CanExecute);
                }

                return m_EditATCCommand;
            }
        }


        public RelayCommand SendToAmexsyCommand
        {
            get { return m_SendToAmexsyCommand; }
        }

        public RelayCommand SendToAmexsyTestCommand
        {
            get { return m_SendToAmexsyTestCommand; }
        }

        private RelayCommand m_CopyATCFlightplanToClipboardCommand;
        public RelayCommand CopyATCFlightplanToClipboardCommand
        {
            get
            {
                // Shares the gate of the ATC edit command, so copying the short ATC plan is
                // allowed only when editing would be.
                return m_CopyATCFlightplanToClipboardCommand ??
                       (m_CopyATCFlightplanToClipboardCommand =
                        new RelayCommand(CopyATCFlightplanToClipboard, CanCopyATCFlightplanToClipboard));
            }
        }

        private bool CanCopyATCFlightplanToClipboard()
        {
            return EditInICAOFlightPlanning_CanExecute();
        }

        private void CopyATCFlightplanToClipboard()
        {
            // Puts the same text the preview shows on the clipboard as plain text, so the
            // ShouldIncludeSupplementaryInfoInATCString setting decides what is copied.
            Clipboard.SetData(DataFormats.Text, ATCFPLPreviewText);
        }

        public RelayCommand AddAFTNAddressCommand
        {

            get
            {
                // Executes with the current CustomAFTN text; its can-execute is re-queried by the
                // CustomAFTN setter on every edit.
                return m_AddAFTNAddressCommand ??
                       (m_AddAFTNAddressCommand = new RelayCommand(() => AddAFTNAddresses(CustomAFTN),
                                                                   () => IsAFTNInputValid(CustomAFTN)));
            }
        }

        private bool IsAFTNInputValid(string str)
        {
            // Empty or whitespace-only input disables the add command. Otherwise the text is split
            // on single spaces and every token must pass the ICAO AFTN address check, so one bad
            // token disables adding all of them.
            if (string.IsNullOrWhiteSpace(str))
            {
                return false;
            }
            return str.Split(' ').All(aftn => ICAOAFTNAddress.VerifyICAOAFTNAddress(aftn));
        }

        public string CustomAFTN
        {
            get { return m_CustomAFTN; }
            set
            {
                m_CustomAFTN = value;
                RaisePropertyChanged(() => CustomAFTN);
                // Re-querying here keeps the add button in step with each keystroke in the AFTN
                // input box.
                AddAFTNAddressCommand.RaiseCanExecuteChanged();
            }
        }

        private void AddAFTNAddresses(string aftnAddresses)
        {
            // Splits on single spaces, the same way IsAFTNInputValid does. Addresses are added one
            // at a time, so if a later token throws, the earlier ones stay in the list.
            foreach (string aftnAddress in aftnAddresses.Split(' '))
            {
                AddAFTNAddress(aftnAddress);
            }

        }

        private void AddAFTNAddress(string aftnAddress)
        {

            if (ICAOAFTNAddress.VerifyICAOAFTNAddress(aftnAddress))
            {
                var aftn = new EAFTNAddress(aftnAddress);
                // New addresses go into the user-specified list of the flight specification that
                // owns the flight log. When the log's parent is not an EFlightSpecification, the
                // address is dropped silently but the input is still cleared.
                var flightSpec = m_FlightDataController.FlightLog.Parrent as EFlightSpecification;
                if (flightSpec != null)
                {
                    flightSpec.UserSpecifiedAFTNAdresses.Add(aftn);
                }

                // Clearing the input through the property also raises its change notification and
                // disables the add command until new text is typed. The split array being iterated
                // is not affected.
                CustomAFTN = "";
            }
            else
            {
                // An invalid token aborts the remaining tokens. The command's can-execute normally
                // keeps invalid input from reaching this point.
                throw new InvalidOperationException("Not valid AFTN address");
            }


            RaisePropertyChanged(() => AFTNAddresses);
            // Adding an address can change whether filing is possible, so the dispatch commands
            // are re-queried along with the address list.
            RaiseCanExecuteChangedForAllDispatchCommands();
        }




        public RelayCommand DispatchFlightToCBAndAmexsyCommand
        {
            get
            {
                return m_DispatchFlightToCBAndAmexsyCommand;
            }
        }
        private RelayCommand m_DispatchFlightToCBAndAmexsyCommand;

        public RelayCommand DispatchFlightToCBCommand
        {
            get
            {
                // Built on first access. Unlike the Amexsy commands, CrewBriefing upload needs
                // only CanDispatch, not the NM filing validity.
                return m_DispatchFlightToCBCommand ??
                       (m_DispatchFlightToCBCommand = new RelayCommand(() => { DispatchFlightToCB(); },
                       () => { return CanDispatch(); }));
            }
        }

        public RelayCommand CancelAmexsyUploadCommand
        {
            get
            {
                return
                    m_CancelAmexsyUploadCommand ??
                    (m_CancelAmexsyUploadCommand = new RelayCommand(() =>
                    {
                        // Telemetry is recorded only when the user cancels the confirmation panel
                        // of a flight that is at least partly flown under VFR.
                        if (ShowAmexsyDispatch && IsPartOfFlightVFR)
                        {
                            Telemetry.Track(m_FlightDataController.User,
                                "After AMEXSY VFR warning. User clicked \"Cancel.\"");
                        }
                        ShowAmexsyDispatch = false;
                    }));
            }
        }

        public RelayCommand DispatchFlightToAmexsyCommand
        {
            get
            {
                return m_DispatchFlightToAmexsyCommand;
            }
        }



        public RelayCommand ShowAdequateAirportsCommand
        {
            get { return this.m_ShowAdequateAirportsCommand; }
        }

        public bool ShowAmexsyDispatch
        {
            get
            {
                return m_ShowAmexsyDispatch;
            }

            set
            {
                // Field assignment first, then notifications: the panel text depends on the
                // test-only flag the calling command has just set, and the dispatch commands are
                // re-queried because the panel's visibility is part of the upload flow.
                m_ShowAmexsyDispatch = value;
                RaisePropertyChanged(() => ShouldOnlyFileToTestAddresses);
                RaisePropertyChanged(() => FilingToMessage);
                RaiseCanExecuteChangedForAllDispatchCommands();
                RaisePropertyChanged(() => ShowAmexsyDispatch);
            }
        }

        public IAFTNAddressesCollection AFTNAddresses
        {
            get
            {
                // Returns null before any flight log exists. The bound address list then shows
                // nothing.
                if (m_FlightDataController?.FlightLog == null)
                {
                    return null;
                }
                // For a log owned by a flight specification, the user-specified addresses of that
                // specification are shown; otherwise the flight log's own AFTN list is used.
                var effSpec = this.m_FlightDataController.FlightLog.Parrent as EFlightSpecification;
                if (effSpec == null)
                {
                    return m_FlightDataController.FlightLog.AFTNAddresses;
                }
                else
                {
                    return effSpec.UserSpecifiedAFTNAdresses;
                }
            }
        }

        public string PDFFlightLogPath
        {
            get { return m_PDFFlightLogPath; }
            set
            {
                // The preview Viewer binds to this property, so assigning a new path is what makes
                // the preview show the regenerated flight-log PDF.
                m_PDFFlightLogPath = value;
                RaisePropertyChanged(() => PDFFlightLogPath);
            }
        }

        public string NMValidationText
        {
            get { return m_NMValidationText; }
            set
            {
                m_NMValidationText = value;
                RaisePropertyChanged(() => NMValidationText);
            }
        }

        public Visibility FlightplanValidationVisibility
        {
            get { return m_FlightplanValidationVisibility; }
            set
            {
                m_FlightplanValidationVisibility = value;
                RaisePropertyChanged(() => FlightplanValidationVisibility);
            }
        }

        public string DispatcherName
        {
            get { return this.m_FlightDataController.DispatcherName; }
            set
            {
                // The comparison uses the raw input before quotes are stripped. For example, with
                // a stored value AB, typing A"B still counts as a change and stores AB again.
                if (this.m_FlightDataController.DispatcherName != value)
                {
                    if (value != null)
                    {
                        // Double quotes are removed from the dispatcher name before it reaches the
                        // controller; a null value is passed through unchanged.
                        value = value.Replace("\"", "");
                    }
                    this.m_FlightDataController.DispatcherName = value;
                    RaisePropertyChanged(() => DispatcherName);
                }
            }
        }
        public bool IsDispatcherNameEnabled
        {
            get
            {
                return m_IsDispatcherNameEnabled;
            }
        }

        public string Freetext1
        {
            get { return this.m_FlightDataController.FlightSpec.OfpFreeTextPart1; }
            set
            {
                // Each free-text property writes straight through to the matching OFP free-text
                // part of the flight specification and raises its notification only when the text
                // actually differs.
                if (this.m_FlightDataController.FlightSpec.OfpFreeTextPart1 != value)
                {
                    this.m_FlightDataController.FlightSpec.OfpFreeTextPart1 = value;
                    RaisePropertyChanged(() => Freetext1);
                }
            }
        }

        public string Freetext2
        {
            get { return this.m_FlightDataController.FlightSpec.OfpFreeTextPart2; }
            set
            {
                if (this.m_FlightDataController.FlightSpec.OfpFreeTextPart2 != value)
                {
                    this.m_FlightDataController.FlightSpec.OfpFreeTextPart2 = value;
                    RaisePropertyChanged(() => Freetext2);
                }
            }
        }

        public string Freetext3
        {
            get { return this.m_FlightDataController.FlightSpec.OfpFreeTextPart3; }
            set
            {
                if (this.m_FlightDataController.FlightSpec.OfpFreeTextPart3 != value)
                {
                    this.m_FlightDataController.FlightSpec.OfpFreeTextPart3 = value;
                    RaisePropertyChanged(() => Freetext3);
                }
            }
        }

        #region URF Features

        public string URFMilitaryId
        {
            // An absent flight specification reads as an empty string, so bound text boxes never
            // receive null.
            get { return m_FlightDataController.FlightSpec?.URFMilitaryId ?? string.Empty; }
            set
            {
                // Compares against the getter, so with no specification an empty value is treated
                // as unchanged and nothing is written.
                if(URFMilitaryId != value)
                {
                    m_FlightDataController.FlightSpec.URFMilitaryId = value;
                    RaisePropertyChanged(() => URFMilitaryId);
                }
            }
        }

        private bool m_URFMilitaryIdVisible;
        /// <summary>
        /// Visibility and editability of the URF fields come from the feature configuration read
        /// once during initialization.
        /// </summary>
        public bool IsURFMilitaryIdVisible
        {
            get { return m_URFMilitaryIdVisible; }
        }

        private bool m_URFMilitaryIdEditable;
        public bool IsURFMilitaryIdEditable
        {
            get { return m_URFMilitaryIdEditable; }
        }

        public string URFId
        {
            get { return m_FlightDataController.FlightSpec?.URFId ?? string.Empty; }
            set
            {
                if(URFId != value)
                {
                    m_FlightDataController.FlightSpec.URFId = value;
                    RaisePropertyChanged(() => URFId);
                }
            }
        }

        private bool m_URFIdVisible;
        public bool IsURFIdVisible
        {
            get { return m_URFIdVisible; }
        }

        private bool m_URFIdEditable;
        public bool IsURFIdEditable
        {
            get { return m_URFIdEditable; }
        }

        private string m_URFIdFieldName;
        public string URFIdFieldName
        {
            get { return m_URFIdFieldName; }
        }

        #endregion

        public bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
        {
            // Every observed event first queues a re-query of all dispatch commands on the UI
            // thread, before the event-specific handling below runs on the calling thread.
            DispatcherHelper.UIDispatcher.BeginInvoke(
                new Action(
                    () =>
                    {
                        RaiseCanExecuteChangedForAllDispatchCommands();
                    }));
            if (raisedEvent.Equals(CFlightDataController.PDFPathChangedEvent))
            {
                // PDF completion handshake: the busy flag is cleared under the same lock
                // RefreshPreview uses. A request that arrived during generation starts one new run
                // instead of publishing the now outdated path; otherwise the new path is published
                // to the viewer.
                lock (m_PDFLock)
                {
                    m_IsGeneratingPdf = false;
                    if (m_ShouldRestartPdfGeneration)
                    {
                        m_ShouldRestartPdfGeneration = false;
                        RefreshPdf();
                    }
                    else
                    {
                        PDFFlightLogPath = m_FlightDataController.PDFFlightLogPath;
                    }
                }


            }
            else if (raisedEvent.Equals(CFlightDataController.FlightLogReadyForPrint))
            {
                // Sends the "StartPrint" message through the MVVM Light messenger to whoever is
                // registered for it.
                Messenger.Default.Send("StartPrint");
            }
            else if (raisedEvent.Equals(CFlightDataController.FlightLogChangedEvent))
            {
                EFlightLog logToUse = m_FlightDataController.FlightLog;

                // The PDF is refreshed only for an existing flight log that is not a planning
                // proxy, and only when AutoRefreshPDF is on.
                if ((logToUse as EFlightLogProxy == null) && (logToUse != null))
                {
                    //Only update pdf if not a planning flight.
                    if (AutoRefreshPDF)
                    {
                        PreviewItem.SignalNewDataAvailable();
                    }
                }

                // Update AFTN only if flight log.
                // (No need to update planning flight since we dont use them)
                if (!m_ShouldOnlyFileToTestAddresses)
                {
                    m_FlightDataController.MergeAFTNAddresses(logToUse);
                }

                RaisePropertyChanged(() => AFTNAddresses);

                EFlightSpecification flightSpec = null;
                if (logToUse != null)
                {
                    flightSpec = logToUse.Parrent as EFlightSpecification;
                }

                if (flightSpec != null)
                {
                    if (flightSpec.ATCOtherInfoItem18 == null)
                    {
                        // Item 18 is created empty when missing so the formatted other-info text
                        // from the flight rules can be appended.
                        flightSpec.ATCOtherInfoItem18 = new Domain.ASFlight.Entity.FlightATCItem18.EFlightATCItem18();
                    }
                    flightSpec.ATCItem18.Append(flightSpec.FlightRules.FormatOtherInfo(logToUse),true);
                }
                ATCViewModel.RaiseATCOtherInfoChanged();
                RaisePropertyChanged(() => ATCFPLPreviewText);

                // Filing validity is recomputed on the UI thread from the controller's NM check of
                // ATC item 18. Setting IsFlightValidForFiling also re-queries the dispatch
                // commands, and the RAIM and loadsheet commands are refreshed because a new flight
                // log can change their inputs.
                DispatcherHelper.UIDispatcher.BeginInvoke(
                    new Action(
                        () =>
                        {
                            if (!m_FlightDataController.IsFlightATCItem18NMValid())
                            {
                                IsFlightValidForFiling = false;
                            }
                            else //set to true even if aftn is null (will receive error message in UpdateAFTN)
                            {
                                IsFlightValidForFiling = true;
                            }

                            GenerateRaimPredictionCommand.RaiseCanExecuteChanged();
                            UploadRaimPredictionCommand.RaiseCanExecuteChanged();
                            PrintLoadSheetCommand.RaiseCanExecuteChanged();
                            UploadLoadSheetCommand.RaiseCanExecuteChanged();
                        }));
            }
            else if (raisedEvent.Equals(CFlightDataController.FlightSpecificationChangedEvent))
            {
                // Any specification change marks the flight as not valid for filing until a later
                // flight-log change validates item 18 again.
                InvalidateFlightValidForFiling();
            }
            else if (raisedEvent.Equals(CFlightDataController.PDFGenerationFailed))
            {
                lock (m_PDFLock)
                {
                    m_IsGeneratingPdf = false;
                    // On failure, generation restarts only when auto refresh is on and a refresh
                    // was requested meanwhile; otherwise the busy flag is cleared and the preview
                    // stays as it is.
                    if (AutoRefreshPDF && m_ShouldRestartPdfGeneration)
                    {
                        m_ShouldRestartPdfGeneration = false;
                        RefreshPdf();
                    }
                }
            }
            // Always returns true, whichever event was raised.
            return true;
        }

        private void InvalidateFlightValidForFiling()
        {
            // Goes through the property, which already re-queries the commands. The second
            // re-query is harmless.
            IsFlightValidForFiling = false;
            RaiseCanExecuteChangedForAllDispatchCommands();
        }

        public override void OnClose()
        {
            // Dropping the cached commands lets the lazy command properties build new instances if
            // they are read again. Commands built only in InitializeDispatchViewModel stay null
            // after this.
            m_PrintLoadSheetCommand = null;
            m_UploadLoadSheetCommand = null;
            m_UploadRaimPrediction = null;
            m_GenerateRaimPredictionCommand = null;
            m_FlightPlanningCommonCommands = null;
            m_AddAFTNAddressCommand = null;
            m_SendToAmexsyTestCommand = null;
            m_SendToAmexsyCommand = null;
            m_EditATCCommand = null;

            base.OnClose();
            m_ATCViewModel?.OnClose();
            EditATCManuallyClicked = null;
            // Observer and event subscriptions are removed before the controller reference is
            // cleared, because UnsubscribeToEvents returns early when the reference is null.
            m_FlightDataController?.Unsubscribe(this);
            UnsubscribeToEvents();
            m_FlightDataController = null;
        }


        private readonly object m_PDFLock = new object();
        public void RefreshPdf()
        {
            // Calling this while a generation runs throws. RefreshPreview avoids that by checking
            // the busy flag under m_PDFLock and queuing a restart instead.
            if (m_IsGeneratingPdf)
            {
                throw new ApplicationException("I'm already refreshing!");
            }
            // Nothing starts, and the busy flag stays false, unless the specification is valid and
            // a flight log exists. A refresh request on an incomplete flight is simply dropped.
            if (m_FlightDataController.FlightSpec.IsValid && (m_FlightDataController.FlightLog != null))
            {
                m_IsGeneratingPdf = true;
                m_FlightDataController.StartPDFGeneration();
            }
        }

        public ASRibbonContextPageGroup CreateRibbon()
        {
            var group = new ASRibbonContextPageGroup()
            {
                Header = "Dispatch",
                ContextColor = System.Windows.Media.Colors.LightBlue,
                Visibility = Visibility.Collapsed
            };

            // The returned group is also kept in m_DispatchRibbonGroup; it starts collapsed.
            m_DispatchRibbonGroup = group;

            var page = new ARibbonPage("Dispatch", false);

            page.Groups.Add(CreateDispatchGroup());
            page.Groups.Add(CreateICAOGroup());
            page.Groups.Add(CreateViewGroup());
            // The runway-analysis attach group appears only if EnableRWA was called before the
            // ribbon is built, because CreateAttachGroupItem reads m_FlightViewModel.
            if (m_FlightViewModel != null)
            {
                page.Groups.Add(CreatePrintGroup());
            }
            group.Pages.Add(page);

            return group;
        }

        private ARibbonGroup CreateDispatchGroup()
        {
            var dispatchToBothButton = new ARibbonBigButtonItem(
                RibbonStringResources.Ribbon_DispatchPage_UploadGroup_CBAndAmexsyItem,
                DispatchFlightToCBAndAmexsyCommand,
                "Send-To-Both.png",
                null,
                "CTRL + D");

            // Each ribbon button also gets a Ctrl-key shortcut bound to the same command, so the
            // shortcut obeys the same can-execute gate as the button: Ctrl+D for both uploads,
            // Ctrl+B for CrewBriefing and Ctrl+A for Amexsy.
            KeyboardEventListener.Instance.BeginListeningCtrlKey('D', DispatchFlightToCBAndAmexsyCommand, this, m_module, null);

            var uploadToCBButton = new ARibbonBigButtonItem(
                RibbonStringResources.Ribbon_DispatchPage_UploadGroup_CBItem,
                DispatchFlightToCBCommand,
                "Send-To-CrewBriefing.png",
                null,
                "CTRL + B");

            KeyboardEventListener.Instance.BeginListeningCtrlKey('B', DispatchFlightToCBCommand, this, m_module, null);

            var uploadToAmexsyButton = new ARibbonBigButtonItem(
                RibbonStringResources.Ribbon_DispatchPage_UploadGroup_AmexsyItem,
                SendToAmexsyCommand,
                "Send-To-Amexsy.png",
                null,
                "CTRL + A"
                );

            KeyboardEventListener.Instance.BeginListeningCtrlKey('A', SendToAmexsyCommand, this, m_module, null);

            var uploadToAmexsyTestButton = new ARibbonSmallButtonItem(
                RibbonStringResources.Ribbon_DispatchPage_UploadGroup_AmexsyTestItem,
                SendToAmexsyTestCommand,
                "Send-To-Amexsy.png");
            // The Amexsy test upload is a child of the live Amexsy button rather than a button of
            // its own in the group.
            uploadToAmexsyButton.Children.Add(uploadToAmexsyTestButton);

            var actionGroup = new ARibbonGroup(RibbonStringResources.Ribbon_DispatchPage_UploadGroup)
            {
                Items =
                    {
                        dispatchToBothButton,
                        uploadToCBButton,
                        uploadToAmexsyButton
                    }
            };
            return actionGroup;
        }

        private ARibbonGroup CreateICAOGroup()
        {
            var icaoGroup = new ARibbonGroup(RibbonStringResources.Ribbon_DispatchPage_ICAOGroup)
            {
                Items =
                {
                    CreateATCItem()
                }
            };
            return icaoGroup;
        }

        private ARibbonBase CreateATCItem()
        {
            var atcButton = new ARibbonBigButtonItem(
                RibbonStringResources.Ribbon_DispatchPage_ICAOGroup_EditATC,
                EditATCCommand,
                "New-Flight-Plan-ICAO.png",
                null,
                "CTRL + I");

            var copyShortAtcButton = new ARibbonSmallButtonItem(
                RibbonStringResources.Ribbon_DispatchPage_ICAOGroup_CopyShortATC,
                CopyATCFlightplanToClipboardCommand,
                "CopyShortATC.png");

            atcButton.Children.Add(copyShortAtcButton);

            KeyboardEventListener.Instance.BeginListeningCtrlKey('I', EditATCCommand, m_module, m_module, null);     

            return atcButton;
        }

        private ARibbonGroup CreateViewGroup()
        {
            var viewGroup = new ARibbonGroup(RibbonStringResources.Ribbon_DispatchPage_ViewGroup);

            viewGroup.Items.Add(CreateLoadsheetItem());

            viewGroup.Items.Add(CreateRaimItem());

            viewGroup.Items.Add(CreateRouteAnalysisItem());


            // The driftdown button is added only when the controller reports the driftdown license
            // as enabled, so the item order of the view group changes with the license.
            if (m_FlightDataController.IsGarneRixDriftdownLicenseEnabled())
            {
                viewGroup.Items.Add(CreateDriftdownItem());
            }

            viewGroup.Items.Add(CreateAdequateAirportsItem());
            viewGroup.Items.Add(CreateChartItem());

            return viewGroup;
        }

        private ARibbonGroup CreatePrintGroup()
        {
            var printGroup = new ARibbonGroup(RibbonStringResources.Ribbon_DispatchPage_AttachGroup)
            {
                Items =
                {
                    CreateAttachGroupItem()
                }
            };
            return printGroup;
        }

        private ARibbonBase CreateChartItem()
        {
            var chartButton = new ARibbonBigButtonItem(
                RibbonStringResources.Ribbon_FlightPlanPage_ChartGroup_ViewAllDefaultCharts,
                null,
                "Show-Charts.png", null, "CTRL + H")
            {
                Command = m_FlightPlanningCommonCommands.ViewDefaultRSChartPackageCommand
            };
            // The shortcut is bound to the command just assigned to the button, so Ctrl+H and the
            // button always run the same command.
            KeyboardEventListener.Instance.BeginListeningCtrlKey('H', chartButton.Command, m_module, m_module, null);


            var defaultWindTemperatureChartButton = new ARibbonSmallButtonItem
            {
                Text = RibbonStringResources.Ribbon_FlightPlanPage_ChartGroup_ViewDefaultWindTemperatureChart,
                Command = m_FlightPlanningCommonCommands.ViewDefaultWindTemperatureChartCommand
            };

            chartButton.Children.Add(defaultWindTemperatureChartButton);


            var signifWXButton = new ARibbonSmallButtonItem
            {
                Text = RibbonStringResources.Ribbon_FlightPlanPage_ChartGroup_ViewSignificantWXChart,
                Command = m_FlightPlanningCommonCommands.ViewSignificantWXChartCommand
            };

            chartButton.Children.Add(signifWXButton);


            var crossSectionButton = new ARibbonSmallButtonItem
            {
                Text = RibbonStringResources.Ribbon_FlightPlanPage_ChartGroup_ViewCrossSectionChart,
                Command = m_FlightPlanningCommonCommands.ViewCrossSectionChartCommand
            };

            chartButton.Children.Add(crossSectionButton);

            return chartButton;
        }

        private ARibbonBase CreateLoadsheetItem()
        {
            var loadSheetButton = new ARibbonBigButtonItem(
                RibbonStringResources.Ribbon_FlightPlanPage_DocumentGroup_GenerateLoadSheet,
                PrintLoadSheetCommand,
                "Generate-Loadsheet.png", null, "CTRL + L");

            KeyboardEventListener.Instance.BeginListeningCtrlKey('L', PrintLoadSheetCommand, m_module, m_module, null);

            var uploadLoadsheet = new ARibbonSmallButtonItem(RibbonStringResources.Ribbon_FlightPlanPage_DocumentGroup_UploadLoadSheet,
                  UploadLoadSheetCommand, "Upload-Loadsheet.png")
            {
                ToolTip = RibbonStringResources.Ribbon_FlightPlanPage_DocumentGroup_UploadLoadSheet_Tooltip_Disabled
            };

            loadSheetButton.Children.Add(uploadLoadsheet);
            return loadSheetButton;
        }

        private ARibbonBase CreateAttachGroupItem()
        {
            // Requires m_FlightViewModel to be set; CreateRibbon only calls this when it is.
            var rwaCommand = m_FlightViewModel.CreateRWATLRCommand;

            var rwButton = new ARibbonBigButtonItem(
                RibbonStringResources.Ribbon_DispatchPage_AttachGroup_RWA,
                rwaCommand,
                "RunwayAnalysis.png");

            return rwButton;
        }

        private ARibbonBase CreateRaimItem()
        {
            var raimPredictionButton = new ARibbonBigButtonItem(
                RibbonStringResources.Ribbon_FlightPlanPage_DocumentGroup_GenerateRaimPrediction,
                GenerateRaimPredictionCommand,
                "Raim Prediction.png");

            var uploadRaimPrediction = new ARibbonSmallButtonItem(
                RibbonStringResources.Ribbon_FlightPlanPage_DocumentGroup_UploadRaimPrediction,
                UploadRaimPredictionCommand,
                "Upload-RAIM.png");

            raimPredictionButton.Children.Add(uploadRaimPrediction);

            return raimPredictionButton;
        }

        private ARibbonBase CreateRouteAnalysisItem()
        {
            // This is the one ribbon label given as a literal string instead of a resource.
            var routeAnalysisButton = new ARibbonBigButtonItem(
                "Generate Route Analysis",
                m_FlightPlanningCommonCommands.OpenRouteAnalysisCommand,
                "routeAnal.png");

            return routeAnalysisButton;
        }

        private ARibbonBase CreateDriftdownItem()
        {
            var driftdownButton = new ARibbonBigButtonItem(
                RibbonStringResources.Ribbon_FlightPlanPage_DocumentGroup_Driftdown,
                m_ShowDefaultDriftdownCommand,
                "routeAnal.png");

            return driftdownButton;
        }


        internal ARibbonBase CreateAdequateAirportsItem()
        {
            // The cast null picks the constructor overload that takes a Binding, so the button
            // gets no binding but still shows the Ctrl+Q shortcut text.
            var adequateAirportsSelectorButton = new ARibbonBigButtonItem(              
                RibbonStringResources.Ribbon_FlightPlanPage_DocumentGroup_ShowAdequateAirports,
                ShowAdequateAirportsCommand,
                "AdequateAirportSelector.png", (Binding)null, "CTRL + Q");

            KeyboardEventListener.Instance.BeginListeningCtrlKey('Q', ShowAdequateAirportsCommand, m_module, m_module, null);
            return adequateAirportsSelectorButton;
        }

        #region VALIDATION

        /// <summary>
        /// This property is used to debug why we cannot dispatch to cb in AFD-17884
        /// </summary>
        public ECanDispatchStatus WhyCantIDispatch
        {
            get { return _whyCantIDispatch; }
            set
            {
                // Set returns true only when the value really changes, so the debug line is
                // written once per change of reason rather than on every can-execute query.
                if (Set(() => WhyCantIDispatch, ref _whyCantIDispatch, value))
                {
                    ASLogManager.Instance.GetLogger(GetType()).Debug(string.Format("PPS-4433 CanIDispatch was changed to:{0}", _whyCantIDispatch));
                }
            }
        }

        private bool CanDispatch()
        {
            // A running driftdown calculation blocks dispatch without updating WhyCantIDispatch,
            // so the reason still shows the result of the previous evaluation.
            if (m_DriftdownViewModel.IsCalculating)
            {
                return false;
            }

            if (ASConfiguration.EApplication.GenericInstance.ApplicationSettings.OfflineModeEnabled)
            {
                WhyCantIDispatch = ECanDispatchStatus.IsOfflineMode;
                return false;
            }

            // The checks run in a fixed order and the first failing one decides the recorded
            // reason. This method runs as the can-execute of several commands, so it is evaluated
            // often.
            if (!UniqueValuesChanged)
            {
                WhyCantIDispatch = ECanDispatchStatus.CopyOfFlightWithNoneChangedUniqueValues;
                return false;
            }

            if (m_FlightDataController?.FlightSpec?.AircraftState == null)
            {
                WhyCantIDispatch = ECanDispatchStatus.AircraftNotConfigured;
                return false;
            }
            if (m_FlightDataController?.FlightLog == null)
            {
                WhyCantIDispatch = ECanDispatchStatus.NoFlightlog;
                return false;
            }
            if (!m_FlightDataController.IsFlightValid())
            {
                WhyCantIDispatch = ECanDispatchStatus.FlightIsInvalid;
                return false;
            }
            // The flight is blocked only when neither the full validity nor the local validity
            // flag of the specification holds.
            if (!m_FlightDataController.FlightSpec.IsValid && !m_FlightDataController.FlightSpec.IsLocalFlightValid)
            {
                WhyCantIDispatch = ECanDispatchStatus.FlightSpecificationIsInvalid;
                return false;
            }
            if (m_FlightDataController.FlightSpec.IsReclearenceFlight)
            {
                WhyCantIDispatch = ECanDispatchStatus.IsReclearanceFlight;
                return false;
            }
            if (m_FlightDataController.IsAwaitingFlightCalculation)
            {
                WhyCantIDispatch = ECanDispatchStatus.IsAwaitingFlightCalculation;
                return false;
            }
            if (m_FlightDataController.IsAwaitingGridMoraCalculation)
            {
                WhyCantIDispatch = ECanDispatchStatus.IsAwaitingGridMoraCalculation;
                return false;
            }
            if (m_FlightDataController.IsAwaitingPDPPointCalculation)
            {
                WhyCantIDispatch = ECanDispatchStatus.IsAwaitingPDPPointCalculation;
                return false;
            }
            if (m_FlightDataController.FlightLog.TripPackage == null)
            {
                WhyCantIDispatch = ECanDispatchStatus.TripPackageIsMissingFromFlightLog;
                return false;
            }
            var fuelPackage = m_FlightDataController.FlightLog.TripPackage.FuelPackage;
            if (fuelPackage == null)
            {
                WhyCantIDispatch = ECanDispatchStatus.FuelPackageIsMissingFromTripPackage;
                return false;
            }
            // Both masses are converted to kilograms, and fuel counts as short only when the
            // minimum exceeds the total by at least 1 kg. For example, a minimum of 5000 kg with
            // 4999.5 kg on board passes (5000 is less than 5000.5), but with 4999 kg it fails
            // (5000 is not less than 5000).
            if (fuelPackage.MinimumRequiredFuel.In<Kilogram>() >= fuelPackage.TotalFuel.In<Kilogram>() + ASMass.Create<Kilogram>(1.0).In<Kilogram>())
            {
                WhyCantIDispatch = ECanDispatchStatus.MinimumRequiredFuelNotMet;
                return false;
            }
            // The center-of-gravity check applies only to aircraft types with an envelope and to
            // flights using the with-loads load type.
            if (m_FlightDataController.AircraftType.HasEnvelope &&
                m_FlightDataController.FlightSpec.SelectedLoadType.TypeId == Domain.ASInterfaces.Enums.ELoadTypeIds.LOADTYPE_WITH_LOADS &&
                !m_FlightDataController.FlightLog.IsCGsWithinEnvelope())
            {
                WhyCantIDispatch = ECanDispatchStatus.CenterOfGravityIsOutsideEnvelope;
                return false;
            }
            if (m_FlightDataController.FlightSpec.FlightRoute == null)
            {
                WhyCantIDispatch = ECanDispatchStatus.FlightRouteNotSet;
                return false;
            }
            // The aircraft state's structure is cast to EStructure, and at least one crew member
            // of pilot type must be present in its crew compartments.
            if (((EStructure)m_FlightDataController.FlightSpec.AircraftState.Structure).CrewCompartmentList.GetCrewByType(CrewType.Pilot)
                    .FirstOrDefault() == null)
            {
                WhyCantIDispatch = ECanDispatchStatus.PilotNotSet;
                return false;
            }
            if (string.IsNullOrEmpty(m_FlightDataController.FlightSpec.FLTNumber))
            {
                WhyCantIDispatch = ECanDispatchStatus.FLTNumberNotSet;
                return false;
            }
            if (m_FlightDataController.FlightSpec.ATCTypeOfFlight == null)
            {
                WhyCantIDispatch = ECanDispatchStatus.ATCTypeOfFlightNotSet;
                return false;
            }
            // The runway-analysis, terrain, MEL and OAT checks each block dispatch only until the
            // user sets the matching ShouldIgnore flag.
            if (!m_FlightDataController.RWAUploadToCBAllowed && !ShouldIgnoreInvalidTlReport)
            {
                WhyCantIDispatch = ECanDispatchStatus.RunwayAnalysisWarning;
                return false;
            }
            if (!m_FlightDataController.EnrouteTerrainAnalysisUploadToCBAllowed && !ShouldIgnoreInvalidEnrouteTerrainAnalysisReport)
            {
                WhyCantIDispatch = ECanDispatchStatus.EnrouteTerrainAnalysisWarning;
                return false;
            }

            if (m_FlightDataController.FlightSpec.MelSpecification?.MelLimitations != null &&
                m_FlightDataController.FlightSpec.MelSpecification.MelLimitations.Any() && !ShouldIgnoreInvalidMel)
            {
                WhyCantIDispatch = ECanDispatchStatus.MelWarning;
                return false;
            }

            if(!ETPRequiredAdditionalFuelNoWarning())
            {
                WhyCantIDispatch = ECanDispatchStatus.RequiredAdditionalFuelWarning;
                return false; 
            }

            if (!m_FlightDataController.IsFlightRouteOATValid && !ShouldIgnoreInvalidOat)
            {
                WhyCantIDispatch = ECanDispatchStatus.OutsideAirTemperatureWarning;
                return false;
            }

            if (m_FlightDataController.FlightLog != null)
            {
                if (!m_FlightDataController.IsFlightLogDestinationRouteDistanceValid())
                {
                    WhyCantIDispatch = ECanDispatchStatus.DestinationRouteDistanceInvalid;
                    // This warning message is sent on every evaluation in which the route distance
                    // is invalid, so repeated can-execute queries can post it repeatedly.
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning,
                        Strings.FlightCalculation_RouteDistanceNotValid, m_FlightDataController?.FlightSpec?.UniqueId);
                    return false;
                }
            }

            // The PDP point, route and the route's fuel and time packages are required only for
            // flights marked as PDP planning flights.
            if (m_FlightDataController.FlightSpec.IsPDPPlanningFlight)
            {
                if (m_FlightDataController.FlightSpec.PDPPoint == null)
                {
                    WhyCantIDispatch = ECanDispatchStatus.PDPPointNotSet;
                    return false;
                }
                if (m_FlightDataController.FlightSpec.PDPRoute == null)
                {
                    WhyCantIDispatch = ECanDispatchStatus.PDPRouteNotSet;
                    return false;
                }
                if (m_FlightDataController.FlightSpec.PDPRoute.PDPFuelPackage == null)
                {
                    WhyCantIDispatch = ECanDispatchStatus.PDPFuelPackageNotSet;
                    return false;
                }
                if (m_FlightDataController.FlightSpec.PDPRoute.PDPTimePackage == null)
                {
                    WhyCantIDispatch = ECanDispatchStatus.PDPTimePackageNotSet;
                    return false;
                }
            }

            // IsFlightBelowGridMora already returns false when the warning is ignored, so the
            // second condition repeats that rule. The call also updates the grid-MORA banner
            // visibility as a side effect.
            if(IsFlightBelowGridMora() && !ShouldIgnoreGridMoraValidation)
            {
                WhyCantIDispatch = ECanDispatchStatus.GridMoraWarning;
                return false;
            }

            // The signature gate passes only when ShouldIgnoreSignature is true. That happens when
            // signatures are disabled or when the user has chosen to upload with or without a
            // signature.
            if (!ShouldIgnoreSignature)
            {
                WhyCantIDispatch = ECanDispatchStatus.SignatureWarning;
                return false;
            }

            if(!FlightSpec.ATCItem18.IsValid)
            {
                // Like the route-distance check, an invalid item 18 posts its validation error as
                // a warning each time this gate is evaluated.
                var validationError = FlightSpec.ATCItem18.GetValidationError();

                //AFD-16600
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, validationError,
                        FlightSpec?.UniqueId);
                WhyCantIDispatch = ECanDispatchStatus.ATCItem18NotValid;
                return false;
            }
            WhyCantIDispatch = ECanDispatchStatus.NotSet;

            return true;
        }

        /// <summary>
        /// Check if flightspec validate grid mora
        /// </summary>
        /// <returns></returns>
        private bool IsFlightBelowGridMora()
        {
            try
            {
                // The banner is collapsed first so that it reflects only the current evaluation;
                // it becomes Visible again only if the flight is below grid MORA.
                GridMoraValidationShowWarning = Visibility.Collapsed;
                if (m_FlightDataController == null || m_FlightDataController.FlightSpec == null) return false;

                if (m_FlightDataController.FlightSpec.IsFlightBelowGridMora)
                {
                    s_Log.DebugFormat("PPS-3814 - FlightSpec.IsFlightBelowGridMora - {0}",
                        m_FlightDataController.FlightSpec.IsFlightBelowGridMora);
                    GridMoraValidationShowWarning = Visibility.Visible;
                    if (ShouldIgnoreGridMoraValidation)
                    {
                        return false;
                    }
                }

                // Reached when the flight is not below grid MORA, or when it is and the warning is
                // not ignored. The result is then the specification's flag itself.
                return m_FlightDataController.FlightSpec.IsFlightBelowGridMora;
            }
            catch (Exception ex)
            {
                // Any exception is logged at debug level and treated as not below grid MORA, so an
                // error here never blocks dispatch.
                s_Log.DebugFormat("Error in IsFlightBelowGridMora - {0}", ex);
            }
            return false;
        }

        public string GridMoraWarning
        {
            get
            {
                if (FlightSpec == null)
                {
                    return string.Empty;
                }

                return FlightSpec.GridMoraWarning;
            }
        }

        public Visibility GridMoraValidationShowWarning
        {
            get { return _GridMoraValidationShowWarning; }
            set
            {
                Set(() => GridMoraValidationShowWarning, ref _GridMoraValidationShowWarning, value);
                // The warning text is refreshed together with the banner so the displayed text
                // matches what is currently shown.
                RaisePropertyChanged(() => GridMoraWarning);
            }
        }

        public bool ShouldIgnoreGridMoraValidation
        {
            get { return _shouldIgnoreGridMoraValidation; }
            set
            {
                Set(() => ShouldIgnoreGridMoraValidation, ref _shouldIgnoreGridMoraValidation, value);
                RaiseCanExecuteChangedForAllDispatchCommands();
                //invalidate guide item
                m_FlightDataController.NotifyObservers(CFlightDataController.RequestGuideItemValidation);
            }
        }

        public Visibility SignatureValidationShow
        {
            get { return _signatureValidationShow; }
            set { Set(() => SignatureValidationShow, ref _signatureValidationShow, value); }
        }

        public bool ShouldIgnoreSignature
        {
            get { return _shouldIgnoreSignature; }
            set
            {
                Set(() => ShouldIgnoreSignature, ref _shouldIgnoreSignature, value);
                RaisePropertyChanged(() => ShouldIgnoreSignature);
                RaisePropertyChanged(() => UploadWithSignature);
                RaisePropertyChanged(() => UploadWithoutSignature);
                RaiseCanExecuteChangedForAllDispatchCommands();
                m_FlightDataController.NotifyObservers(CFlightDataController.RequestGuideItemValidation);
            }
        }

        public bool UploadWithSignature
        {
            get { return _uploadWithSignature; }
            set
            {
                if(m_LastWarningMessageUploadWithSignature != Guid.Empty)
                {
                    // Any signature-missing error left from an earlier attempt is withdrawn before
                    // the new choice is evaluated.
                    CInfoErrorController.Instance.RemoveNotification(m_LastWarningMessageUploadWithSignature);
                    m_LastWarningMessageUploadWithSignature = Guid.Empty;
                }
                //file.exist should be ok
                string filename = m_FlightDataController.SignatureFileName;
                // The signature file is checked on every assignment, including assigning false.
                // When it is missing, the requested value is ignored, both choices are cleared and
                // the dispatch gate is closed.
                if(!File.Exists(filename))
                {
                    // File does not exist - should not be possible to activate this radiobutton
                    // As of DMP-15 this is done in xaml binding instead.
                    _uploadWithSignature = false;
                    _uploadWithoutSignature = false;
                    m_FlightDataController.FlightSpec.SignatureSignoffMethod = ESignatureSignoffMethodType.UploadedWithSignatureButPilotNotReady;
                    // Going through the property closes the signature gate in CanDispatch and
                    // re-queries the commands.
                    ShouldIgnoreSignature = false; //this results in a validation error on
                    string msg = $"Could not find Signature file: {filename}";
                    s_Log.CriticalError(msg);
                    // The notification id is kept so the next UploadWithSignature or
                    // UploadWithoutSignature assignment can remove this error.
                    m_LastWarningMessageUploadWithSignature = CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, 
                        msg,
                        m_FlightDataController?.FlightSpec?.UniqueId);
                    return;
                }

                // Set value and disable opposite value, but only changing SignatureSignoffMethod if true
                m_FlightDataController.FlightSpec.SignatureSignoffMethod = ESignatureSignoffMethodType.UploadedWithSignatureButPilotNotReady;
                // The method is first reset to not-ready and is upgraded to UploadedWithSignature
                // only for true, so clearing the choice never leaves the flight marked as signed.
                Set(() => UploadWithSignature, ref _uploadWithSignature, value);
                if(value)
                {
                    _uploadWithoutSignature = false;
                    m_FlightDataController.FlightSpec.SignatureSignoffMethod = ESignatureSignoffMethodType.UploadedWithSignature;
                }

                // The flight-log PDF reflects the sign-off method, so the preview is regenerated,
                // or a rerun is queued, after each choice.
                RefreshPreview();
                // Choosing an option (true) opens the signature gate; clearing it (false) closes
                // the gate again.
                ShouldIgnoreSignature = value;
            }
        }

        public bool UploadWithoutSignature
        {
            get { return _uploadWithoutSignature; }
            set
            {
                if(m_LastWarningMessageUploadWithSignature != Guid.Empty)
                {
                    CInfoErrorController.Instance.RemoveNotification(m_LastWarningMessageUploadWithSignature);
                    m_LastWarningMessageUploadWithSignature = Guid.Empty;
                }
                // Mirrors UploadWithSignature without the file check, because uploading without a
                // signature does not need the signature file.
                m_FlightDataController.FlightSpec.SignatureSignoffMethod = ESignatureSignoffMethodType.UploadedWithSignatureButPilotNotReady;
                Set(() => UploadWithoutSignature, ref _uploadWithoutSignature, value);
                if(value)
                {
                    _uploadWithSignature = false;
                    m_FlightDataController.FlightSpec.SignatureSignoffMethod = ESignatureSignoffMethodType.UploadedWithoutSignature;
                }

                RefreshPreview();
                ShouldIgnoreSignature = value;
            }
        }
        #endregion

        #region UPLOAD TO AMEXSY

        private bool CanDispatchToAmexsy()
        {
            // Amexsy filing needs CanDispatch plus one of: the user ignoring the filing warning, a
            // valid NM filing state, or test-only mode.
            return CanDispatch() && (ShouldIgnoreInvalidForFiling || IsFlightValidForFiling || ShouldOnlyFileToTestAddresses);
        }

        private bool CanDispatchToAmexsyTest()
        {
            // The test upload is offered only for flights subject to NM validation, and, unlike
            // the live upload, it cannot bypass an invalid filing state.
            return CanDispatch() && m_FlightDataController.IsFlightSubjectToNMValidation(m_FlightDataController.FlightLog) && IsFlightValidForFiling;
        }

        public bool IsFlightValidForFiling
        {
            get { return m_IsFlightValidForFiling; }
            set
            {
                // No equality check, so every assignment re-notifies the binding and re-queries
                // the dispatch commands.
                m_IsFlightValidForFiling = value;
                RaisePropertyChanged(() => IsFlightValidForFiling);
                RaiseCanExecuteChangedForAllDispatchCommands();
            }
        }

        private bool m_ShouldOnlyFileToTestAddresses;
        public bool m_IsFlightValidForFiling = false;
        public bool m_ShouldIgnoreInvalidForFiling = false;
        private bool m_DispatchShowErrorAsWarning;
        private ValidationResult m_DispatchValidationState;
        private EFlightValidationResult m_ValidationResult;

        public bool ShouldIgnoreInvalidForFiling
        {
            get { return m_ShouldIgnoreInvalidForFiling; }
            set
            {
                m_ShouldIgnoreInvalidForFiling = value;
                RaisePropertyChanged(() => ShouldIgnoreInvalidForFiling);
                RaiseCanExecuteChangedForAllDispatchCommands();
            }
        }

        public bool ShouldOnlyFileToTestAddresses
        {
            get
            {
                return m_ShouldOnlyFileToTestAddresses;
            }
        }

        public string FilingToMessage
        {
            get
            {
                // Starts with the live-filing text, switches to the test-system text in test-only
                // mode, and is replaced by the simulation text whenever FILEAS is enabled for the
                // user or the aircraft and the endpoint app setting is non-empty. The simulation
                // text also wins over the test text.
                string baseText = $"You are about to send a LIVE flightplan. Do you want to proceed?";
                if (ShouldOnlyFileToTestAddresses)
                {
                    baseText = $"You are about to send a flightplan to a TEST system. This function should NOT be used operationally. Do you want to proceed?";
                }

                if (ASConfiguration.EApplication.UserInstance(m_FlightDataController.User).UserSettings.UseFILEAS ||
                    (m_FlightDataController.Aircraft != null && m_FlightDataController.Aircraft.UseFILEAS))
                {
                    var fileasEndpointUrl =
                        ConfigurationManager.AppSettings[CAmexsyUploadController.GetFILEAS_ENDPOINTKEY];
                    if (!string.IsNullOrEmpty(fileasEndpointUrl))
                    {
                        baseText =
                            $"You are about to send a flightplan to a AS-SIMULATION system. This function should NOT be used operationally. Do you want to proceed?";
                    }
                }

                return baseText;
            }
        }

       

        private bool IsValidationAddress(string AFTNAddress)
        {
            // Plain ordinal string equality, so the address must match
            // EUROCONTROL_VALIDATION_ADDRESS exactly, including case.
            return (AFTNAddress == EUROCONTROL_VALIDATION_ADDRESS);
        }

        public bool IsValidationStatusFailed
        {
            get
            {
                // With no stored validation result the status is reported as not failed.
                // m_ValidationResult is set only when NM validation fails in
                // DispatchFlightToAmexsy.
                if (m_ValidationResult == null)
                {
                    return false;
                }

                if (m_ValidationResult.IsNMValid)
                {
                    return false;
                }

                return true;
            }
        }

        public ImageSource ValidationImage
        {
            get
            {
                return m_ValidationImage;
            }

            private set
            {
                m_ValidationImage = value;
                RaisePropertyChanged(() => ValidationImage);
            }
        }

        public ImageSource TLRValidationImage
        {
            get { return m_TLRValidationImage; }
            private set
            {
                m_TLRValidationImage = value;
                RaisePropertyChanged(() => TLRValidationImage);
            }
        }

        private ImageSource m_ValidationImage;
        private ImageSource m_TLRValidationImage;

        public bool IsPartOfFlightVFR
        {
            get
            {
                // A missing specification or flight-rules object counts as not VFR.
                if (m_FlightDataController.FlightSpec == null || m_FlightDataController.FlightSpec.FlightRules == null)
                {
                    return false;
                }

                // True for pure VFR and for both mixed rule types, VFR then IFR and IFR then VFR.
                return m_FlightDataController.FlightSpec.FlightRules is EVisualFlightRules ||
                       m_FlightDataController.FlightSpec.FlightRules is VFRThenIFRFlightRule ||
                       m_FlightDataController.FlightSpec.FlightRules is IFRThenVFRFlightRule;
            }
        }


        /// <summary>
        /// Async void command handler: the wait cursor is shown for the whole upload, and
        /// exceptions are caught here because none can reach the caller.
        /// </summary>
        private async void DispatchFlightToCB(bool? shouldOnlyFileToTestAddresses = null, bool? showAmexsyDispatch = null)
        {
            using (new WindowWaitCursor())
            {
                try
                {
                    PerformanceReportLogger.Start(this.m_FlightDataController.FlightSpec.Gufi,
                        PerformanceActionType.Upload,
                        "Dispatch flight (Press CB-Upload until meessage due 'Uploaded to CrewBriefing')", "");
                    DateTime start = DateTime.Now;
                    // DispatchFlightAsync catches its own errors, so this await returns normally
                    // even when the CrewBriefing upload failed.
                    await DispatchFlightAsync(m_shouldPrintFlightLog, true, false, m_shouldOpenPDF);
                    // The optional arguments are applied only after the CrewBriefing upload. The
                    // combined command passes false and true, which opens the Amexsy confirmation
                    // in live mode once CrewBriefing is done.
                    if (shouldOnlyFileToTestAddresses != null)
                        this.m_ShouldOnlyFileToTestAddresses = (bool) shouldOnlyFileToTestAddresses;
                    if (showAmexsyDispatch != null)
                        ShowAmexsyDispatch = (bool) showAmexsyDispatch;
                    DateTime end = DateTime.Now;
                    double elapsedTime = (end - start).TotalMilliseconds;
                }
                catch (Exception ex)
                {
                    s_Log.CriticalError("Unkown error while trying to upload to CB", ex);
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning,
                        "Could not upload the flight to CrewBriefing due to an unknown error", m_FlightDataController?.FlightSpec?.UniqueId);
                }
            }
        }

        private bool CanExecuteEnrouteTerrainAnalysis()
        {
            return !m_DriftdownViewModel.IsCalculating;
        }

        private Task DispatchFlightAsync(bool printFlightLog, bool uploadToCrewBriefing, bool uploadToAMEXSY,
            bool openPDF)
        {
            // The upload runs on a thread-pool task so the UI stays responsive. Failures are
            // logged and reported as a warning inside the task, so the returned task completes
            // without faulting.
            return Task.Run(async () =>
            {
                try
                {
                    // If the config for features performing terrain analysis is enabled and user didn't ignore warning
                    if (ConfigurationHelper.GetConfiguration(this.FlightSpec.User).Features.PerformTerrainAnalysisCheckBool &&
                        !this.ShouldIgnoreInvalidEnrouteTerrainAnalysisReport)
                    {
                        // TerrainAnalysis of type Warning will set
                        // this.EnrouteTerrainAnalysisUploadToCBAllowed = false;
                        await this.m_DriftdownViewModel.ShowDefaultDriftdown().ConfigureAwait(false);
                        //Throws exception in order to halt the upload to aeroView if EnrouteTerrainAnalysis is not calculated with success.
                        if (!this.m_DriftdownViewModel.IsCalculatedWithSuccees)
                            throw new Exception("EnrouteTerrain Analysis failed");
                    }
                        

                    var identifier = FlightSpec.TelemetryIdentifier;
                    // The telemetry sequence brackets only the controller's dispatch call and is
                    // keyed by the flight's telemetry identifier.
                    Telemetry.StartTimeSequence(identifier, "Upload to CrewBriefing", FlightSpec.User);
                    Telemetry.TrackTimeSequence(identifier, "Begin", FlightSpec.User, DateTime.Now);
                    m_FlightDataController.DispatchFlight(printFlightLog, uploadToCrewBriefing, uploadToAMEXSY, openPDF);
                    Telemetry.TrackTimeSequence(identifier, "End", FlightSpec.User, DateTime.Now);
                    Telemetry.StopTimeSequence(identifier);
                }
                catch (Exception ex)
                {
                    s_Log.CriticalError("Unkown error while trying to upload to CB", ex);
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning,
                        "Could not upload the flight to CrewBriefing due to an unknown error", FlightSpec?.UniqueId);
                }
            });
        }

        private async void DispatchFlightToAmexsy()
        {
            using (new WindowWaitCursor())
            {
                try
                {
                    // Records that the user went ahead with sending after the VFR warning was
                    // shown in the confirmation panel.
                    if (ShowAmexsyDispatch && IsPartOfFlightVFR)
                    {
                        Telemetry.Track(m_FlightDataController.User, "After AMEXSY VFR warning. User clicked \"Send to AMEXSY.\"");
                    }

                    // Without a flight log, or with a log not owned by a flight specification,
                    // nothing is sent and the confirmation panel stays open.
                    EFlightLog flightlog = this.FlightLog;
                    if (flightlog == null)
                    {
                        return;
                    }

                    EFlightSpecification flightSpec = flightlog.Parrent as EFlightSpecification;
                    if (flightSpec == null)
                    {
                        return;
                    }

                    IAFTNAddressesCollection origAddresses = null;
                    // When the "ppsDebug" app setting is "true" or test-only mode is on, the
                    // user-specified addresses are swapped for a one-entry list holding
                    // EUROCONTROL_VALIDATION_ADDRESS. The flight log's own AFTN list is cleared
                    // and the original list is kept in origAddresses.
                    if (ConfigurationManager.AppSettings["ppsDebug"] == "true" || this.m_ShouldOnlyFileToTestAddresses)
                    {
                        var testCollection = new AFTNAddressesCollection();
                        var testAFTNAddress = new EAFTNAddress(EUROCONTROL_VALIDATION_ADDRESS)
                                          {
                                              ShouldFileTo = true
                                          };
                        testCollection.Add(testAFTNAddress);
                        origAddresses = flightSpec.UserSpecifiedAFTNAdresses;
                        flightSpec.UserSpecifiedAFTNAdresses = testCollection;
                        this.m_FlightDataController.FlightLog.AFTNAddresses = null;
                        RaiseCanExecuteChangedForAllDispatchCommands();
                    }

                    FlightplanValidationVisibility = Visibility.Collapsed;
                    if (m_FlightDataController.IsFlightSubjectToNMValidation(this.FlightLog))
                    {
                        // NM validation runs synchronously on the UI thread before the upload, and
                        // only for flights the controller marks as subject to it.
                        EFlightValidationResult result =
                            MNMFlightValidationManager.Instance().ValidateFlight(this.FlightLog);
                        if (!result.IsNMValid)
                        {
                            // The backing field is set directly; the explicit re-query below
                            // stands in for the notification the property setter would raise.
                            m_IsFlightValidForFiling = false;
                            FlightplanValidationVisibility = Visibility.Visible;
                            m_ValidationResult = result;
                            NMValidationText = result.NMValidationError;
                            RaiseCanExecuteChangedForAllDispatchCommands();
                            // If the user has chosen to ignore invalid filing, the failure is
                            // reported and the upload continues. Otherwise the panel closes and
                            // the method returns before any upload.
                            if (ShouldIgnoreInvalidForFiling)
                            {
                                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning,
                                    "The NM validation did not succeed. However you have chosen to ignore the warning so the flight will be uploaded anyway.", m_FlightDataController?.FlightSpec?.UniqueId);
                                s_Log.Warning(string.Format("The NM validation did not succeed. User ignored the warning so flight uploaded anyway.\r\n{0}", result.ResultAsText()));
                                //AFD-16600
                            }
                            else
                            {
                                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning,
                                    "The NM validation did not succeed. The flight could not be uploaded to AMEXSY. Please correct the error and try again.", m_FlightDataController?.FlightSpec?.UniqueId);
                                s_Log.Warning(string.Format("The NM validation did not succeed. The flight could not be uploaded to AMEXSY.\r\n{0}", result.ResultAsText()));
                                ShowAmexsyDispatch = false;
                                return;
                            }
                        }

                    }
                    // Amexsy only: print and open-PDF use the current field values, and the
                    // CrewBriefing upload is off.
                    await
                        DispatchFlightAsync(m_shouldPrintFlightLog, false, true, m_shouldOpenPDF);
                    
                    // origAddresses is non-null only when the test-address swap happened, so the
                    // user's own addresses are put back after the upload.
                    if (origAddresses != null)
                    {
                        flightSpec.UserSpecifiedAFTNAdresses = origAddresses;
                    }
                    ShowAmexsyDispatch = false;
                }
                catch (Exception ex)
                {

                    s_Log.CriticalError("Unkown error while trying to upload to AMEXSY", ex);
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning,
                        "Could not upload the flight to AMEXSY due to an unknown error", m_FlightDataController?.FlightSpec?.UniqueId);
                }
            }
        }

        #endregion

        #region Events

        private void SubscribeToEvents()
        {
            // The specification-changed event is a plain .NET event, while the other four are
            // observer subscriptions handled in Update. UnsubscribeToEvents removes the same five.
            m_FlightDataController.FlightSpecificationChanged += m_controller_FlightSpecificationChanged;

            m_FlightDataController.Subscribe(this, CFlightDataController.FlightLogReadyForPrint, false);

            m_FlightDataController.Subscribe(this, CFlightDataController.PDFPathChangedEvent, false);

            m_FlightDataController.Subscribe(this, CFlightDataController.PDFGenerationFailed, false);

            m_FlightDataController.Subscribe(this, CFlightDataController.FlightLogChangedEvent, false);
        }

        private void UnsubscribeToEvents()
        {
            // Does nothing once the controller has been cleared, so the order of calls in OnClose
            // matters.
            if (m_FlightDataController == null)
            {
                return;
            }
            m_FlightDataController.FlightSpecificationChanged -= m_controller_FlightSpecificationChanged;
            m_FlightDataController.Unsubscribe(this, CFlightDataController.FlightLogReadyForPrint);
            m_FlightDataController.Unsubscribe(this, CFlightDataController.PDFPathChangedEvent);
            m_FlightDataController.Unsubscribe(this, CFlightDataController.PDFGenerationFailed);
            m_FlightDataController.Unsubscribe(this, CFlightDataController.FlightLogChangedEvent);
        }
        #endregion Events

        public void RefreshPreview()
        {
            // The lock makes the check of the busy flag and the start of generation one step with
            // respect to the completion handlers in Update. A request during a run only marks a
            // restart, so many requests collapse into a single rerun.
            lock (m_PDFLock)
            {
                if (m_IsGeneratingPdf)
                {
                    m_ShouldRestartPdfGeneration = true;
                    return;
                }

                RefreshPdf();
            }
        }

       private bool ICAOFlightPlanningPluginInstalled()
       {
           // The ICAO editing plugin counts as installed when a module specification is registered
           // under the name "ICAOFplLiteModuleSpecification" in the module container.
           return ModuleContainer.IsRegistered<IModuleSpecification>("ICAOFplLiteModuleSpecification");
       }


        #region Flight planning cross launch start


        private void EditInICAOFlightPlanning()
        {
            // Records that the user chose manual ATC editing from the confirmation panel after the
            // VFR warning.
            if (ShowAmexsyDispatch && IsPartOfFlightVFR)
            {
                Telemetry.Track(m_FlightDataController.User, "After AMEXSY VFR warning. User clicked \"Change ATC manually.\"");
            }
            // The edit event is raised only from the dialog's Confirmed handler, so closing the
            // dialog without confirming does nothing.
            ASConfirmationDialog confirmDialog = new ASConfirmationDialog(400);
            confirmDialog.Confirmed += confirmDialog_Confirmed;
            confirmDialog.ShowDialog(Strings.DispatchViewModel_EditATCManually_WarningHeader, Strings.DispatchViewModel_EditATCManually_WarningContent);
        }

        private bool EditInICAOFlightPlanning_CanExecute()
		{
            return ICAOFlightPlanningPluginInstalled() && CanDispatch();
        }
        private void confirmDialog_Confirmed(object sender, EventArgs e)
        {
            OnEditATCManuallyClicked(e);
        }

        private void RaiseEditATCManuallyEvent(object sender, Telerik.Windows.Controls.WindowClosedEventArgs e)
        {
            // Only an explicit true dialog result raises the event; a null or false result is
            // ignored.
            if (e.DialogResult != null)
            {
                if ((bool)e.DialogResult)
                {
                    OnEditATCManuallyClicked(EventArgs.Empty);
                }
            }
        }

        #endregion

        public FlightEnvelopeViewModel GetEnvelopeViewModel()
        {
            return m_FlightEnvelopeViewModel;
        }

        public RelayCommand PrintLoadSheetCommand
        {
            get { return m_PrintLoadSheetCommand ?? (m_PrintLoadSheetCommand = new RelayCommand(PrintLoadSheet, CanPrintLoadSheet)); }
        }

        public RelayCommand UploadLoadSheetCommand
        {
            get { return m_UploadLoadSheetCommand ?? (m_UploadLoadSheetCommand = new RelayCommand(UploadLoadSheet, CanUploadLoadSheet)); }
        }

        public void PrintLoadSheet()
        {
            // The envelope view is created on demand, then its preview is refreshed before export
            // so that the PDF matches the current loads. Afterwards the controller opens the
            // loadsheet.
            if (m_FlightEnvelopeViewModel.FlightEnvelopeView == null)
            {
                m_FlightEnvelopeViewModel.CreateEnvelopePreviewContent();
            }

            m_FlightEnvelopeViewModel.PreviewItem.RefreshContent();
            m_FlightEnvelopeViewModel.FlightEnvelopeView.ExportToPdf();
            m_FlightDataController.OpenLoadSheet();
            // Printing can change the controller's loadsheet state, so the upload command is
            // re-queried.
            UploadLoadSheetCommand.RaiseCanExecuteChanged();
        }

        public void UploadLoadSheet()
        {
            // If no loadsheet has been created yet, it is generated first, so an upload never
            // needs a separate print step.
            if (!m_FlightDataController.LoadSheetCreated)
            {
                PrintLoadSheet();
            }

            this.m_FlightDataController.UploadLoadSheetToCrewBriefing();
        }

        private bool CanPrintLoadSheet()
        {
            if (m_FlightDataController?.FlightSpec == null)
            {
                return false;
            }

            // Printing requires the controller to be idle, a with-loads flight that is not a
            // reclearance flight, and a valid flight whose forecast winds, if used, are available.
            if (!(m_FlightDataController.State is FlightDataControllerIdleState))
            {
                return false;
            }

            if (m_FlightDataController.FlightSpec.SelectedLoadType.TypeId != Domain.ASInterfaces.Enums.ELoadTypeIds.LOADTYPE_WITH_LOADS)
            {
                return false;
            }

            if (m_FlightDataController.FlightSpec.IsReclearenceFlight)
            {
                return false;
            }

            return IsFlightValid();
        }

        private bool CanUploadLoadSheet()
        {
            if (m_FlightEnvelopeViewModel == null)
            {
                return false;
            }

            // Uploading a loadsheet is allowed only after the flight itself has been uploaded to
            // CrewBriefing, and only for with-loads flights.
            if (m_FlightDataController == null ||
                m_FlightDataController.FlightSpec == null ||
               !m_FlightDataController.FlightSpec.WasUploadedToCrewbriefing)
            {
                return false;
            }

            if (m_FlightDataController.FlightSpec.SelectedLoadType.TypeId != Domain.ASInterfaces.Enums.ELoadTypeIds.LOADTYPE_WITH_LOADS)
            {
                return false;
            }

            return true;
        }

        public bool IsFlightValid()
        {
            if (m_FlightDataController == null)
            {
                return false;
            }

            if (!m_FlightDataController.IsFlightValid())
            {
                return false;
            }

            if (!IsWindStatusValid(m_FlightDataController.FlightSpec))
            {
                return false;
            }

            return true;
        }

        private bool IsWindStatusValid(EFlightSpecification flightSpec)
        {
            // A missing specification counts as valid here; the controller's flight check before
            // this call is what rejects an incomplete flight.
            if (flightSpec == null)
            {
                return true;
            }

            // Only forecasted wind types need data: winds must be available for the
            // specification's departure time.
            if (flightSpec.SelectedWindType.IsForecastedType)
            {
                if (!m_FlightDataController.AreForecastedWindsAvailable(flightSpec.DepartureTime))
                {
                    return false;
                }
            }
            return true;
        }

        private bool m_IsGeneratingPdf;
        public RelayCommand GenerateRaimPredictionCommand
        {
            get { return m_GenerateRaimPredictionCommand ?? (m_GenerateRaimPredictionCommand = new RelayCommand(GenerateRaimPrediction, CanGenerateRaimPrediction)); }
        }

        public RelayCommand UploadRaimPredictionCommand
        {
            // Generation and upload share the same can-execute, so both are enabled or disabled
            // together.
            get { return m_UploadRaimPrediction ?? (m_UploadRaimPrediction = new RelayCommand(UploadRaimPrediction, CanGenerateRaimPrediction)); }
        }

        public void GenerateRaimPrediction()
        {
            StartRaimBackgroundWorker(false);
        }

        public void UploadRaimPrediction()
        {
            StartRaimBackgroundWorker(true);
        }

        private void StartRaimBackgroundWorker(bool uploadToCrewBriefing)
        {
            // A load entry named for RAIM generation and keyed by the flight's Gufi marks a run in
            // progress, so a second request for the same flight returns at once.
            if (ASLoadHelper.Instance.HasLoadName(READING_RAIMPREDICTION_STRING, FlightSpec.Gufi))
            {
                return;
            }

            var worker = new BackgroundWorker();
            worker.DoWork += RaimPredictionWork;
            worker.RunWorkerCompleted += RaimPredictionWorkEnded;
            // The indeterminate progress entry is started before the worker runs, and
            // RaimPredictionWorkEnded always ends it in its finally block, which also clears the
            // guard above.
            ASLoadHelper.StartManualIndeterminateLoad(READING_RAIMPREDICTION_STRING, READING_RAIMPREDICTION_STRING, m_FlightDataController.FlightSpec.Gufi);
            worker.RunWorkerAsync(uploadToCrewBriefing);
        }

        private void RaimPredictionWork(object sender, DoWorkEventArgs e)
        {
            var uploadToCrewBriefing = (bool)e.Argument;
            // Runs on a background thread. An empty path means no prediction was produced, and
            // then nothing is opened or uploaded.
            var path = m_RaimPredictionController.GetRaimPrediction(uploadToCrewBriefing);

            if (!string.IsNullOrEmpty(path))
            {
                if (!uploadToCrewBriefing)
                {
                    // For a local generation the resulting file is opened with the system's
                    // default handler for its type.
                    System.Diagnostics.Process.Start(path);
                }
                else
                {
                    m_FlightDataController.UploadRaimPredictionToCrewBriefing(path);
                }
            }
        }

        private void RaimPredictionWorkEnded(object sender, RunWorkerCompletedEventArgs e)
        {
            try
            {
                // An exception thrown in RaimPredictionWork arrives here as e.Error and is
                // reported as a warning.
                if (e.Error != null)
                {
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning,
                        "An error occurred while generating Raim Prediction", m_FlightDataController?.FlightSpec?.UniqueId);
                }
            }
            finally
            {
                ASLoadHelper.LoadEnded(READING_RAIMPREDICTION_STRING, FlightSpec.Gufi);
            }
        }

        private bool CanGenerateRaimPrediction()
        {
            if (m_RaimPredictionController == null)
            {
                return false;
            }
            if (m_FlightDataController?.FlightSpec == null)
            {
                return false;
            }
            if (m_FlightDataController?.FlightSpec?.IsReclearenceFlight == true)
            {
                return false;
            }
            // Both RAIM commands need the prediction controller and a specification that is not a
            // reclearance flight; the final decision is left to the controller's readiness flag.
            return m_RaimPredictionController.FlightReadyForRaimPrediction;
        }

        

        private ASPreviewItem m_FlightlogPreviewItem;

        public ASPreviewItem PreviewItem
        {
            get
            {
                // Created once. Refreshing the preview goes through RefreshPreview, and the viewer
                // is built by CreateFlightLogPreviewCOntent only when the preview needs its
                // element.
                return m_FlightlogPreviewItem ?? (m_FlightlogPreviewItem = new ASPreviewItem()
                {
                    Header = m_Header,
                    RefreshContent = RefreshPreview,
                    GenerateUIElement = CreateFlightLogPreviewCOntent
                });
            }
        }

        private UIElement CreateFlightLogPreviewCOntent()
        {   
            // The viewer's data context is this view model, and its file path is bound to
            // PDFFlightLogPath, so a published path appears in the viewer without further calls.
            var view = new Viewer(m_FlightDataController.User, m_Header)
            {
                DataContext = this,
                PDFSaveFileName = FlightSpec.CreateDefaultFilename()
            };

            var fileBinding = new Binding { Path = new PropertyPath("PDFFlightLogPath") };

            view.SetBinding(Viewer.PDFFilePathProperty, fileBinding);

            return view;
        }

        public void RefreshPDFSaveFileName(string fileName)
        {
            // The viewer is reached through the target of the GenerateUIElement delegate and its
            // preview element. Any failure, such as the viewer not existing yet, is swallowed and
            // the save name stays unchanged.
            try
            {
                ((Viewer)((DispatchViewModel)PreviewItem.GenerateUIElement.Target).PreviewItem.UIElement).PDFSaveFileName = fileName;
            }
            catch (Exception)
            {

            }
        }

        protected ATCInfoViewModel CreateAtcInfoViewModel()
        {
            // Has the same null guard and result as CreateATCInfoViewModel.
            if (m_FlightDataController == null || m_FlightDataController.FlightSpec == null)
            {
                return null;
            }
            return new ATCInfoViewModel(m_FlightDataController);
        }

        public ATCInfoViewModel ATCViewModel 
        {
            get { return m_ATCViewModel; }
        }

        public ATCInfoViewModel GetATCViewModel()
        {
            return m_ATCViewModel;
        }

        protected AdequateAirportsSelectorViewModel CreateAdequateAirportsSelectorViewModel()
        {
            if (m_FlightDataController == null || m_FlightDataController.FlightSpec == null)
            {
                return null;
            }

            return new AdequateAirportsSelectorViewModel(m_FlightDataController);
        }

        public AdequateAirportsSelectorViewModel AdequateAirportsSelectorViewModel
        {
            get
            {
                return this.m_AdequateAirportsSelectorViewModel;
            }
        }

        public AdequateAirportsSelectorViewModel GetAdequateAirportsSelectorViewModel()
        {
            return this.m_AdequateAirportsSelectorViewModel;
        }

        public string ATCFPLPreviewText
        {
            get
            {
                // Reads FlightLog with no null check, so it expects a flight log to exist when
                // bindings query it.
                return FlightLog.GenerateShortATC(ShouldIncludeSupplementaryInfoInATCString);
            }
        }

        private bool m_ShouldIncludeSupplementaryInfoInATCString;

        public bool ShouldIncludeSupplementaryInfoInATCString
        {
            get { return m_ShouldIncludeSupplementaryInfoInATCString; }
            set
            {
                m_ShouldIncludeSupplementaryInfoInATCString = value; 
                RaisePropertyChanged(() => ShouldIncludeSupplementaryInfoInATCString);
                // The preview text depends on this flag, so its change notification is raised
                // together with the flag's own.
                RaisePropertyChanged(() => ATCFPLPreviewText);
            }
        }

        public bool ShouldUploadFMS
        {
            get
            {
                // Reads false whenever the controller or specification is missing; the setter then
                // ignores assignments instead of failing.
                return m_FlightDataController != null && m_FlightDataController.FlightSpec != null && m_FlightDataController.FlightSpec.ShouldUploadFMS;
            }
            set
            {
                if (m_FlightDataController == null || m_FlightDataController.FlightSpec == null)
                {
                    return;
                }

                m_FlightDataController.FlightSpec.ShouldUploadFMS = value;
            }
        }

        public bool ShouldUploadSET
        {
            get
            {
                // The SET flag also needs an aircraft on the specification; without one it reads
                // false and assignments are ignored.
                return m_FlightDataController != null && m_FlightDataController.FlightSpec != null &&
                       m_FlightDataController.FlightSpec.Aircraft != null && m_FlightDataController.FlightSpec.ShouldUploadSET;
            }
            set
            {
                if (m_FlightDataController == null || m_FlightDataController.FlightSpec == null || m_FlightDataController.FlightSpec.Aircraft == null)
                {
                    return;
                }

                m_FlightDataController.FlightSpec.ShouldUploadSET = value;
            }
        }

        public bool IsUploadSETEnabled
        {
            get
            {
                if (m_FlightDataController == null || m_FlightDataController.FlightSpec == null || m_FlightDataController.FlightSpec.Aircraft == null)
                {
                    return false;
                }
                // The SET upload option is enabled only for aircraft configured to print the
                // single-engine operations report.
                return m_FlightDataController.FlightSpec.Aircraft.ShouldPrintSingleEngineOpsReport;
            }

        }

        public EFlightLog FlightLog
        {
            get
            {
                return m_FlightDataController.FlightLog;
            }
        }

        public IEFlightSpecification FlightSpec
        {
            get
            {
                // Returns null after OnClose has cleared the controller, which the
                // null-conditional uses of FlightSpec rely on.
                if (m_FlightDataController != null)
                {
                    return m_FlightDataController.FlightSpec;
                }
                return null;
            }
        }

        public void OnExceptionoccurred(ASException ex)
        {
        }

        /// <summary>
        /// Controls two points in Update: whether a flight-log change marks the preview as having
        /// new data, and whether a failed generation restarts a queued request.
        /// </summary>
        public bool AutoRefreshPDF { get; set; }

        public bool CanAcceptGuideChange(GuideItemChange guideChange)
        {
            return true; //always valid to change
        }

        public ValidationState GetValidationState()
        {
            // Every check is evaluated up front rather than inside the condition, so each one
            // updates its warning banner even when an earlier one has already failed.
            bool tlrValid = IsTLRValid();
            bool melValid = IsMelValid();
            bool oatValid = IsOATValid();
            bool enterrValid = IsEnrouteTerrainAnalysisValid();
            bool uniquevaluescheanged = IsUniqueValuesChanged();
            bool addtionalFuelIsValid = ETPRequiredAdditionalFuelNoWarning();
            // The signature choice is deliberately left out of the guide validation, even though
            // CanDispatch still requires it.
            bool gridMoraError = IsFlightBelowGridMora();
            //10677 don't care about signature validation when the combined
            //setting is fetched from config, depends on machine to machine.
            if (!enterrValid || !tlrValid || !melValid || !oatValid || !addtionalFuelIsValid || gridMoraError ||
                !uniquevaluescheanged)
            {
                // Any failing check makes the guide item an error; otherwise the state is Success
                // once a flight log exists, and Unset before that.
                return ValidationState.Error;
            }
            
            if (FlightLog != null)
            {
                return ValidationState.Success;
            }
            
            return ValidationState.Unset;
        }

        private bool IsTLRValid()
        {
            try
            {
                // When the controller allows the runway-analysis upload, the banner is hidden.
                // Otherwise the banner is shown and the check passes only if the user has accepted
                // the warning.
                if (m_FlightDataController.RWAUploadToCBAllowed)
                {
                    TlReportValidationShow = Visibility.Collapsed;
                    return true;
                }

                TlReportValidationShow = Visibility.Visible;
                s_Log.Debug("Show TLR warning i dispatch");
                if (ShouldIgnoreInvalidTlReport)
                {
                    return true;
                }

                return false;
            }
            catch (Exception ex)
            {
                s_Log.DebugFormat("Error in IsTLRValid - {0}", ex);
            }
            // Errors are logged and treated as valid, so an exception never turns the guide item
            // into an error.
            return true;
        }

        private bool IsEnrouteTerrainAnalysisValid()
        {
            try
            {
                if (m_FlightDataController.EnrouteTerrainAnalysisUploadToCBAllowed)
                {
                    EnrouteTerrainAnalysisReportValidationShow = Visibility.Collapsed;
                    // When terrain analysis is allowed again, the acceptance flag is reset through
                    // its backing field, without notifications. A later warning then has to be
                    // accepted anew.
                    _shouldIgnoreInvalidEnrouteTerrainAnalysisReport = false;
                    return true;
                }

                EnrouteTerrainAnalysisReportValidationShow = Visibility.Visible;
                if (ShouldIgnoreInvalidEnrouteTerrainAnalysisReport)
                {
                    return true;
                }

                return false;
            }
            catch (Exception ex)
            {
                s_Log.WarningFormat("Error in IsEnrouteTerrainAnalysisValid - {0}", ex);
            }
            return true;
        }

        private bool ETPRequiredAdditionalFuelNoWarning()
        {
            try
            {
                // The warning applies when the fuel package reports missing ETOPS fuel at some ETP
                // greater than zero pounds according to BiggerThan. Accepting it passes the check
                // while the banner stays visible.
                if (FlightLog != null && FlightLog.TripPackage.FuelPackage != null && FlightLog.TripPackage.FuelPackage.ETOPSMissingFuelAtSomeETP.BiggerThan(ASMass.Create<Pound>(0), 1))
                {
                    ETPRequiredAdditionalFuelShowWarning= Visibility.Visible;
                    if (ShouldIgnoreETPRequiredAdditionalFuelWarning)
                    {
                        return true;
                    }
                    return false;
                }
                ETPRequiredAdditionalFuelShowWarning= Visibility.Collapsed;
                return true;
            }
            catch (Exception ex)
            {
                s_Log.WarningFormat("Error in ETPRequiredAdditionalFuelNoWarning - {0}",ex);
            }
            return true;
        }

        private bool IsMelValid()
        {
            try
            {
                // Any MEL limitation on the specification shows the MEL banner; the check passes
                // only if the user has accepted it.
                if (m_FlightDataController.FlightSpec != null && m_FlightDataController.FlightSpec.MelSpecification != null &&m_FlightDataController.FlightSpec.MelSpecification.MelLimitations != null &&m_FlightDataController.FlightSpec.MelSpecification.MelLimitations.Any())
                {
                    MelValidationShow = Visibility.Visible;
                    s_Log.Debug("Show MEL warning in dispatch");
                    if (ShouldIgnoreInvalidMel)
                    {
                        return true;
                    }
                    return false; 
                }
                MelValidationShow = Visibility.Collapsed;
                return true;
            }
            catch (Exception ex)
            {
                s_Log.DebugFormat("Error in IsMelValid - {0}", ex);
            }
            return true;
        }

        private bool IsOATValid()
        {
            try
            {
                // An invalid route OAT shows the OAT banner; a missing specification skips the
                // check and hides the banner.
                if (m_FlightDataController.FlightSpec != null && !m_FlightDataController.IsFlightRouteOATValid)
                {
                    OatValidationShow = Visibility.Visible;
                    s_Log.Debug("Show OAT warning in dispatch");
                    if (ShouldIgnoreInvalidOat)
                    {
                        return true;
                    }
                    return false;
                }
                OatValidationShow = Visibility.Collapsed;
                return true;
            }
            catch (Exception ex)
            {
                s_Log.DebugFormat("Error in IsOATValid - {0}", ex);
            }
            return true;
        }

        private bool IsUniqueValuesChanged()
        {
            try
            {
                // An unchanged copy of a flight always fails this check. There is no ignore flag
                // for this warning.
                if(!UniqueValuesChanged)
                {
                    UniqueValuesNotChangedShowWarning = Visibility.Visible;
                    return false;
                }
                UniqueValuesNotChangedShowWarning = Visibility.Collapsed;
                return true;
            }
            catch(Exception ex)
            {
                s_Log.DebugFormat("Error in IsUniqueValuesChanged - {0}", ex);
            }
            // On error the banner is hidden and the check passes.
            UniqueValuesNotChangedShowWarning = Visibility.Collapsed;
            return true;
        }
        #region IValidationActionEnabledViewmodel

        public bool DispatchShowErrorAsWarning
        {
            get { return m_DispatchShowErrorAsWarning; }
            set
            {
                // Both validation-action properties raise a notification only when the value
                // actually changes.
                if (m_DispatchShowErrorAsWarning == value)
                {
                    return;
                }
                m_DispatchShowErrorAsWarning = value;
                RaisePropertyChanged(() => DispatchShowErrorAsWarning);
            }
        }

        public ValidationResult DispatchValidationState
        {
            get { return m_DispatchValidationState; }
            set
            {
                if (m_DispatchValidationState == value)
                {
                    return;
                }
                m_DispatchValidationState = value;
                RaisePropertyChanged(() => DispatchValidationState);
            }
        }
        #endregion IValidationActionEnabledViewmodel

        public void SelectedGuideItemChanged(GuideItemTypes selectedGuideType)
        {
            //current behaviour is ok, ignore
        }

        public DriftdownViewModel DriftdownViewmodel { get { return m_DriftdownViewModel; } }

        public FlightPlanningCommonCommands FlightPlanningCommands { get { return m_FlightPlanningCommonCommands; } }

        internal void EnableRWA(FlightViewModel flightViewModel)
        {
            // Must be called before CreateRibbon for the runway-analysis attach group to be added.
            m_FlightViewModel = flightViewModel;
        }

        #region Private members

        private SelnoTix.Controller.FlightDataController.CFlightDataController m_FlightDataController;
        private bool m_shouldPrintFlightLog;
        private bool m_shouldOpenPDF;

        private FlightViewModel m_FlightViewModel;

        private RelayCommand m_DispatchFlightToCBCommand;
        private RelayCommand m_DispatchFlightToAmexsyCommand;
        private RelayCommand m_ShowAdequateAirportsCommand;
        private string m_PDFFlightLogPath;
        private string m_CustomAFTN;

		private FlightEnvelopeViewModel m_FlightEnvelopeViewModel;

        private bool m_ShouldRestartPdfGeneration = false;

		private RelayCommand m_PrintLoadSheetCommand;
		private RelayCommand m_UploadLoadSheetCommand;
		private ATCInfoViewModel m_ATCViewModel;
        private AdequateAirportsSelectorViewModel m_AdequateAirportsSelectorViewModel;
        private RelayCommand m_ShowDefaultDriftdownCommand;
        private RelayCommand m_ShowAdvancedDriftdownCommand;
        private RelayCommand m_GenerateRaimPredictionCommand;
        private RelayCommand m_UploadRaimPrediction;
        private DriftdownViewModel m_DriftdownViewModel;

        private FlightPlanningCommonCommands m_FlightPlanningCommonCommands;

        /// <summary>
        /// Name of the load entry that both guards against and shows a running RAIM generation.
        /// </summary>
        private const string READING_RAIMPREDICTION_STRING = "Generating Raim Prediction";
        private CRaimPredictionController m_RaimPredictionController;
        /// <summary>
        /// Address used as the only filing target in test or debug uploads, and the value
        /// IsValidationAddress compares against.
        /// </summary>
        private const string EUROCONTROL_VALIDATION_ADDRESS = "EUCHZMFV";

        #endregion

        private IModule m_module;

        public string GetSingleEngineOpsCalculationLog()
        {
            // Returns an empty string once the controller has been cleared by OnClose.
            if (m_FlightDataController == null)
            {
                return String.Empty;
            }

            return m_FlightDataController.GetSingleEngineOpsCalculationLog();
        }
    }
}
