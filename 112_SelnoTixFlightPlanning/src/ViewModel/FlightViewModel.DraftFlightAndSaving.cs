/*
 * Holds the draft-flight side of the flight view model: the draft note and status that feed the
 * ribbon, Save, Save As, Export and Share, summary zoom, a batch of change notifications, choice
 * of runway analysis model by licence, and flight validation with its wind warning. The fields
 * m_DraftFlightSource and m_DraftFlightSourcePath, set by SetDraftFlightMetaData, Save As and
 * Export, decide whether a later Save writes in place, opens a dialog or does nothing.
 * m_SelectedDraftFlightStatus, set only by the three status setters, and AppliedDraftFlightNote
 * are what every draft save writes. Validation and the wind warning share one stored notification
 * id, so at most one wind warning from this model is shown at a time.
 */
using SelnoTix.Controller.DataController;
using SelnoTix.UIUtilities.ASAirportSelector;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.FlightPlanning.View;
using SelnoTix.FlightPlanning.ViewModel.RunwayAnalysis;
using SelnoTix.FlightPlanning.ViewModel.RunwayAnalysis.APG;
using SelnoTix.FlightPlanning.ViewModel.RunwayAnalysis.GarneRix;
using SelnoTix.FlightPlanningViewBaseClasses;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.FlightPlanningViewBaseClasses.Messages;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.FlightPlanningViewBaseClasses.Validation;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.UIInfrastructure.Ribbon;
using SelnoTix.UIInfrastructure.ViewModels;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

using Binding = System.Windows.Data.Binding;
using BindingMode = System.Windows.Data.BindingMode;
using DraftFlightStatus = SelnoTix.Domain.ServiceInterfaces.Entity.DraftFlightStatus;
using DraftFlightSource = SelnoTix.Domain.ServiceInterfaces.Entity.DraftFlightSource;
using DTOFlightDraft = SelnoTix.Domain.ServiceInterfaces.Entity.DTOFlightDraft;
using IEFlightSpecification = SelnoTix.Domain.ASInterfaces.EntityInterfaces.IEFlightSpecification;
using ImageSource = System.Windows.Media.ImageSource;
using MHUSaveFlightwatchFlightCommand = SelnoTix.Domain.DraftFlight.MSaveFlightplanCommand;
using EDraftFlightMetaData = SelnoTix.Domain.DraftFlight.Entity.EDraftFlightMetaData;
using UpdateSourceTrigger = System.Windows.Data.UpdateSourceTrigger;
using UserControl = System.Windows.Controls.UserControl;
using CErrorController;
using static CErrorController.CInfoErrorController;
using System.Diagnostics;
using SelnoTix.Utility;
using System.ComponentModel;
using GarneRixMessages = SelnoTix.FlightPlanning.ErrorStrings;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public partial class FlightViewModel : ASMainViewModelBase, IDataErrorInfo, IObserver, IGuideEnabledViewModel
    {
        /// <summary>
        /// Tells bindings to re-read time values: a flight spec change affects only RouteTime, and
        /// a flight log change affects the eleven log times below. Always returns true.
        /// </summary>
        protected bool raiseTimePropertyChanges(bool bFlightSpecChanged, bool bFlightLogChanged)
        {
            if (bFlightSpecChanged)
                RaisePropertyChanged(() => RouteTime);

            if (bFlightLogChanged)
            {
                RaisePropertyChanged(() => FlightDestinationTime);
                RaisePropertyChanged(() => FlightAlternate1Time);
                RaisePropertyChanged(() => FlightAlternate2Time);
                RaisePropertyChanged(() => FlightContingencyTime);
                RaisePropertyChanged(() => FlightFinalReserveTime);
                RaisePropertyChanged(() => FlightHoldingTime);
                RaisePropertyChanged(() => FlightAdditionalTime);
                RaisePropertyChanged(() => FlightMinimumRequiredTime);
                RaisePropertyChanged(() => FlightExtraTime);
                RaisePropertyChanged(() => FlightActualTime);
                RaisePropertyChanged(() => FlightTaxiTime);
            }

            return true;
        }

        /// <summary>
        /// Only the flight spec flag matters here; the four wind properties are notified when it is
        /// set, and bFlightLogChanged has no effect. Always returns true.
        /// </summary>
        protected bool raiseWindsPropertyChanges(bool bFlightSpecChanged, bool bFlightLogChanged)
        {
            if (bFlightSpecChanged)
            {
                RaisePropertyChanged(() => SelectedWindType);
                RaisePropertyChanged(() => SelectedWindTypeName);
                RaisePropertyChanged(() => CustomizedHistoricalWindsSelectedMonths);
                RaisePropertyChanged(() => CustomizedHistoricalWindsProbability);
            }

            return true;
        }
        /// <summary>
        /// Sends a zoom-save message through the default MvvmLight messenger with this model as
        /// sender; whatever recipient is registered for that message does the storing.
        /// </summary>
        private void saveCurrentSummaryZoom()
        {
            FlightPlanningSaveSummaryViewZoomMessage savePlanningSummaryViewZoomMessage = new FlightPlanningSaveSummaryViewZoomMessage()
            {
                Sender = this,
            };

            Messenger.Default.Send(savePlanningSummaryViewZoomMessage);
        }

        /// <summary>
        /// Turns a percentage into a zoom factor, for example 150 becomes 1.5; 500 becomes 5.0,
        /// which the setter rejects, so the old zoom stays.
        /// </summary>
        private void SetSummaryZoomValue(int summaryZoomValue)
        {
            SummaryZoomValue = summaryZoomValue / 100.0;
        }

        /// <summary>
        /// Zoom factor for the summary view, where 1.0 means 100%.
        /// </summary>
        public double SummaryZoomValue
        {
            get { return m_SummaryZoomValue; }
            set
            {
                // Voorkom te grote en te kleine zoom instellingen.
                double maximum = 4.0; // 400%
                double minimum = 0.01; //1%
                // Both bounds are accepted: 0.01 and 4.0 are stored. A rejected value is dropped
                // silently with no change notification.
                if (value < minimum || value > maximum)
                    return;

                m_SummaryZoomValue = value;
                RaisePropertyChanged(() => SummaryZoomValue);
            }
        }

        public void RestoreSummaryZoomValue()
        {
            // 1 is inside the allowed range, so the reset always takes effect.
            SummaryZoomValue = 1;
        }

        /// <summary>
        /// Keeps the flag of this model, the dispatch model and the ATC model in step;
        /// DispatchViewModel and ATCViewModel must both exist before this is set, or the setter
        /// throws.
        /// </summary>
        public bool AutoGeneratePDFs
        {
            get { return m_AutoUpdatePDF; }
            set
            {
                m_AutoUpdatePDF = value;
                DispatchViewModel.AutoRefreshPDF = value;
                ATCViewModel.AutoRefreshPDF = value;
                RaisePropertyChanged(() => AutoGeneratePDFs);
            }
        }

        /// <summary>
        /// Loads stored draft metadata into the view state; a null argument leaves everything as it
        /// was.
        /// </summary>
        public void SetDraftFlightMetaData(EDraftFlightMetaData dfMetaData)
        {
            if (dfMetaData != null)
            {
                // Note and applied note both get the stored text, which leaves CanApplyDraftNote
                // false so the Apply button starts disabled.
                AppliedDraftFlightNote = dfMetaData.DraftFlightNote;
                DraftFlightNote = dfMetaData.DraftFlightNote;

                // These two fields decide what the next Save does (see SaveFlightplan).
                m_DraftFlightSourcePath = dfMetaData.DraftFlightSourcePath;
                m_DraftFlightSource = dfMetaData.Source;

                // Clearing all three flags first leaves at most one set. Clearing does not change
                // m_SelectedDraftFlightStatus or the icon, so a status other than these three
                // keeps the previous selection.
                IsStatusNotReadySelected = false;
                IsStatusReadySelected = false;
                IsStatusWaitingSelected = false;

                if (dfMetaData.Status == DraftFlightStatus.Waiting)
                    IsStatusWaitingSelected = true;
                else if (dfMetaData.Status == DraftFlightStatus.Ready)
                    IsStatusReadySelected = true;
                else if (dfMetaData.Status == DraftFlightStatus.NotReady)
                    IsStatusNotReadySelected = true;
            }
        }

        /// <summary>
        /// Edit buffer for the note. Apply is enabled only while the text differs from the applied
        /// note: with applied "A", typing "AB" enables it and deleting back to "A" disables it
        /// again.
        /// </summary>
        public string DraftFlightNote
        {
            get { return m_DraftFlightNote; }
            set
            {
                m_DraftFlightNote = value;
                CanApplyDraftNote = (value != AppliedDraftFlightNote);
                RaisePropertyChanged(() => DraftFlightNote);
            }
        }

        /// <summary>
        /// The note text that the save commands write. Setting it always disables Apply, since the
        /// buffer and the applied note then match when set by the Apply command.
        /// </summary>
        public string AppliedDraftFlightNote
        {
            get { return m_AppliedDraftFlightNote; }
            set
            {
                m_AppliedDraftFlightNote = value;
                CanApplyDraftNote = false;
                RaisePropertyChanged(() => AppliedDraftFlightNote);
            }
        }

        public ImageSource StatusMenuButtonImage
        {
            get { return m_StatusMenuButtonImage; }
            set
            {
                m_StatusMenuButtonImage = value;
                RaisePropertyChanged(() => StatusMenuButtonImage);
            }
        }

        /// <summary>
        /// Built once on first access and cached. It holds only Ready, Waiting and NotReady, so
        /// looking up any other status throws KeyNotFoundException.
        /// </summary>
        public Dictionary<DraftFlightStatus, ImageSource> DraftFlightStatusIcons
        {
            get
            {
                if (m_DraftFlightStatusIcons == null)
                {
                    m_DraftFlightStatusIcons = new Dictionary<DraftFlightStatus, ImageSource>();
                    m_DraftFlightStatusIcons[DraftFlightStatus.Ready] = BitmapLoader.Instance.Load("Draft Status Ready.png", ImageCategory.ApplicationGraphics);
                    m_DraftFlightStatusIcons[DraftFlightStatus.Waiting] = BitmapLoader.Instance.Load("Draft Status Waiting.png", ImageCategory.ApplicationGraphics);
                    m_DraftFlightStatusIcons[DraftFlightStatus.NotReady] = BitmapLoader.Instance.Load("Draft Status Not Ready.png", ImageCategory.ApplicationGraphics);
                }

                return m_DraftFlightStatusIcons;
            }
        }

        /// <summary>
        /// Setting true switches the ribbon icon and the status to be saved. Setting false only
        /// stores the flag, so the last chosen status stays in m_SelectedDraftFlightStatus. These
        /// three setters do not clear each other.
        /// </summary>
        public bool IsStatusReadySelected
        {
            get { return m_IsStatusReadySelected; }
            set
            {
                m_IsStatusReadySelected = value;

                if (value == true)
                {
                    StatusMenuButtonImage = DraftFlightStatusIcons[DraftFlightStatus.Ready];
                    m_SelectedDraftFlightStatus = DraftFlightStatus.Ready;
                }

                RaisePropertyChanged(() => IsStatusReadySelected);
            }
        }

        public bool IsStatusWaitingSelected
        {
            get { return m_IsStatusWaitingSelected; }
            set
            {
                m_IsStatusWaitingSelected = value;

                if (value == true)
                {
                    StatusMenuButtonImage = DraftFlightStatusIcons[DraftFlightStatus.Waiting];
                    m_SelectedDraftFlightStatus = DraftFlightStatus.Waiting;
                }

                RaisePropertyChanged(() => IsStatusWaitingSelected);
            }
        }

        public bool IsStatusNotReadySelected
        {
            get { return m_IsStatusNotReadySelected; }
            set
            {
                m_IsStatusNotReadySelected = value;

                if (value == true)
                {
                    StatusMenuButtonImage = DraftFlightStatusIcons[DraftFlightStatus.NotReady];
                    m_SelectedDraftFlightStatus = DraftFlightStatus.NotReady;
                }

                RaisePropertyChanged(() => IsStatusNotReadySelected);
            }
        }

        public bool UseLongestSIDSTAR
        {
            get
            {
                // Reads through to Flight's SID/STAR options, so Flight must be set before the
                // view reads this.
                return Flight.SIDSTARCalculationOptions.UseLongestSIDSTAR;
            }
            set
            {
            }
        }

        /// <summary>
        /// Builds one ribbon choice whose two-way binding targets the named property on this model,
        /// for example "IsStatusReadySelected", so a click goes through that status setter. The
        /// label comes from DTOFlightDraft and the image is loaded on each call, not taken from
        /// DraftFlightStatusIcons.
        /// </summary>
        private ARibbonRadioButtonItem CreateDFStatusRibbonChoiceItem(string selectedPropertyName, string imgName, DraftFlightStatus dfStatus)
        {
            var choiceBinding = new Binding(selectedPropertyName)
            {
                Source = this,
                Mode = BindingMode.TwoWay,
            };

            ImageSource dfStatusImg = BitmapLoader.Instance.Load(imgName, ImageCategory.ApplicationGraphics);

            return new ARibbonRadioButtonItem(DTOFlightDraft.GetDraftFlightStatusAsString(dfStatus), choiceBinding)
            {
                SmallImageSource = dfStatusImg,
                BackgroundColor = Brushes.White,
                BorderColor = Brushes.White,
                HorizontalAlignment = HorizontalAlignment.Stretch,
                HorizontalContentAlignment = HorizontalAlignment.Left,
                SetBorderColor = true,
                SetBackgroundColor = true,
            };
        }

        /// <summary>
        /// The PropertyChanged trigger writes every keystroke to DraftFlightNote, so
        /// CanApplyDraftNote, and with it the button's enabled state, updates while the user types.
        /// </summary>
        private ASRibbonPromptTextBox CreateDFStatusNoteItem()
        {
            var labelBinding = new Binding("DraftFlightNote")
            {
                Mode = BindingMode.TwoWay,
                UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged,
                Source = this,
            };

            var enableButtonBinding = new Binding("CanApplyDraftNote")
            {
                Mode = BindingMode.TwoWay,
                UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged,
                Source = this,
            };

            // Apply copies the buffer into the applied note, which also disables the button again.
            var applyDNButtonCommand = new RelayCommand(() => { AppliedDraftFlightNote = DraftFlightNote; });

            return new ASRibbonPromptTextBox()
            {
                TextBinding = labelBinding,
                Label = RibbonStringResources.Ribbon_FlightPlanPage_DraftGroup_StatusItem_DraftNoteHeader,
                Height = 75,
                Width = 250,
                TextWrapping = TextWrapping.Wrap,
                ButtonLabel = RibbonStringResources.Ribbon_FlightPlanPage_DraftGroup_StatusItem_ApplyDraftNote,
                ButtonEnabledBinding = enableButtonBinding,
                ButtonCommand = applyDNButtonCommand,
            };
        }


        /// <summary>
        /// Bound to the Apply button's enabled state by CreateDFStatusNoteItem.
        /// </summary>
        public bool CanApplyDraftNote
        {
            get { return m_CanApplyDraftNote; }
            set
            {
                m_CanApplyDraftNote = value;
                RaisePropertyChanged(() => CanApplyDraftNote);
            }
        }

        public override bool IsDispatchedFlightModule
        {
            get
            {
                // Reports the flight as dispatched exactly when the upload flag is set.
                return FlightWasUploadedToCrewbriefing;
            }
        }

        /// <summary>
        /// The base-class file commands map one to one onto the private methods below.
        /// </summary>
        public override void Save()
        {
            SaveFlightplan();
        }

        public override void SaveAs()
        {
            SaveFlightplanAs();
        }

        public override void ExportAs()
        {
            ExportFlightplanAs();
        }

        public override void Share()
        {
            ShareFlightplan();
        }

        public override bool CanSave()
        {
            return true;
        }

        public override bool CanSaveAs()
        {
            return true;
        }

        public override bool CanExportAs()
        {
            // Export reads FlightLog, so it is offered only once a log exists.
            return FlightLog != null;
        }

        public override bool CanShare()
        {
            return true;
        }

        /// <summary>
        /// Local source: writes to the remembered path with the current status and applied note,
        /// keeping that path even on failure. Database source: nothing happens. Any other source,
        /// such as None after an export, falls through to Save As.
        /// </summary>
        private void SaveFlightplan()
        {
            if (m_DraftFlightSource == DraftFlightSource.Local)
            {
                MHUSaveFlightwatchFlightCommand command = new MHUSaveFlightwatchFlightCommand(Flight, m_DraftFlightSourcePath, m_SelectedDraftFlightStatus, AppliedDraftFlightNote);
                try
                {
                    command.Execute();
                }
                catch (Exception)
                {
                    // Any exception is reduced to one generic message; the flight state is left as
                    // it was.
                    MessageBox.Show(ErrorStrings.WARN_SAVE_DRAFTFLIGHT_FAILURE, "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                }
                return;
            }

            if (m_DraftFlightSource != DraftFlightSource.Database)
                SaveFlightplanAs();
        }

        /// <summary>
        /// Asks for a .fplx file name, proposing Flight.CreateDefaultFilename(), with the selected
        /// status shown in the title. Cancelling, where ShowDialog gives false or null, saves
        /// nothing and keeps the current source.
        /// </summary>
        private void SaveFlightplanAs()
        {
            SaveFileDialog dialog = new SaveFileDialog();
            dialog.DefaultExt = ".fplx";
            dialog.Filter = "PPS Draft Flights|*.fplx";
            dialog.OverwritePrompt = true;
            dialog.Title = $"Save Flightplan ({DTOFlightDraft.GetDraftFlightStatusAsString(m_SelectedDraftFlightStatus)}) as...";
            dialog.FileName = Flight.CreateDefaultFilename();

            bool? result = dialog.ShowDialog();

            // Process save file dialog box results
            if (result.HasValue && result.Value == true)
            {
                MHUSaveFlightwatchFlightCommand command = new MHUSaveFlightwatchFlightCommand(Flight, dialog.FileName, m_SelectedDraftFlightStatus, AppliedDraftFlightNote);
                try
                {
                    command.Execute();

                    // Recorded only after Execute returns without throwing, so a failed Save As
                    // keeps the previous source and path, and a later Save still goes where it
                    // went before.
                    m_DraftFlightSourcePath = dialog.FileName;
                    m_DraftFlightSource = DraftFlightSource.Local;
                }
                catch (Exception)
                {
                    MessageBox.Show(ErrorStrings.WARN_SAVE_DRAFTFLIGHT_FAILURE, "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                }
            }
        }

        /// <summary>
        /// This defines the external export for the flight
        /// </summary>
        private void ExportFlightplanAs()
        {
            // Writes the flight log to an XML file through the ARINC 633 export command.
            SaveFileDialog dialog = new SaveFileDialog();
            dialog.DefaultExt = ".xml";
            dialog.Filter = "ARINC 633-1 Flightplan|*.xml";
            dialog.OverwritePrompt = true;
            dialog.Title = $"Export Flightplan ({DTOFlightDraft.GetDraftFlightStatusAsString(m_SelectedDraftFlightStatus)}) as...";

            bool? result = dialog.ShowDialog();

            // Process save file dialog box results
            if (result.HasValue && result.Value == true)
            {
                // The command is built with a fixed NotReady status and no note, whatever status
                // is selected in the ribbon.
                SelnoTix.Domain.DraftFlight.MSaveArinc633FlightPlanCommand command = new SelnoTix.Domain.DraftFlight.MSaveArinc633FlightPlanCommand(FlightLog, dialog.FileName, DraftFlightStatus.NotReady, null);
                // The assignment compiles only because the export command derives from the draft
                // save command, so Execute is called through the base type and returns an
                // ESaveCommandReturnType.
                MHUSaveFlightwatchFlightCommand command2 = command;

                // Cleared before executing, so after any confirmed export, successful or not, the
                // next Save opens the Save As dialog.
                m_DraftFlightSourcePath = null;
                m_DraftFlightSource = DraftFlightSource.None;

                try
                {
                    // Only the two error results show a message; any other result is treated as
                    // success without feedback.
                    switch (command2.Execute())
                    {
                        case SelnoTix.Domain.DraftFlight.ESaveCommandReturnType.ErrorSavingToArinc633:
                            MessageBox.Show(ErrorStrings.WARN_SAVE_ARINC633_FLIGHTPLAN_FAILURE, "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                            break;
                        case SelnoTix.Domain.DraftFlight.ESaveCommandReturnType.ErrorSavingToMetadata:
                            MessageBox.Show(ErrorStrings.WARN_SAVE_DRAFTFLIGHT_FAILURE, "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                            break;
                    }
                }
                catch (Exception e)
                {
                    // Unexpected exceptions add their message text below the generic save warning.
                    MessageBox.Show(ErrorStrings.WARN_SAVE_DRAFTFLIGHT_FAILURE + "\n\n" + e.Message, "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                }
            }
        }

        /// <summary>
        /// The save command is built from the flight alone and its FullFilePath is handed to the
        /// share command before anything runs, so that path must already be known at construction.
        /// If the save throws, sharing is skipped and one share warning is shown.
        /// </summary>
        private void ShareFlightplan()
        {
            MHUSaveFlightwatchFlightCommand saveCommand = new MHUSaveFlightwatchFlightCommand(Flight);
            SelnoTix.Domain.DraftFlight.MShareFlightplanCommand shareCommand = new SelnoTix.Domain.DraftFlight.MShareFlightplanCommand(saveCommand.FullFilePath);
            try
            {
                saveCommand.Execute();
                shareCommand.Execute();
            }
            catch (Exception)
            {
                MessageBox.Show(ErrorStrings.WARN_SHARE_DRAFTFLIGHT_FAILURE, "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
            }
        }

        /// <summary>
        /// Created once on first access with this model as DataContext; later reads return the same
        /// control.
        /// </summary>
        public UserControl BasicFlightDataView
        {
            get
            {
                if (basicFlightDataView == null)
                {
                    basicFlightDataView = new BasicDataView();
                    basicFlightDataView.DataContext = this;
                }

                return basicFlightDataView;
            }
        }

        /// <summary>
        /// Fills in the default callback only when the caller gave none. A null argument is passed
        /// on to SetDialog unchanged before the dialog is shown.
        /// </summary>
        private void ShowGeneralWarningDialog(ShowDialogEventArgs e)
        {
            if (e != null)
            {
                if (e.CallBack == null)
                    e.CallBack = GeneralWarningDialogCallBackCommand;
            }

            GeneralWarningDialogViewModel.SetDialog(e);
            GeneralWarningDialogViewModel.ShowDialog = true;
        }

        /// <summary>
        /// Default callback for the general warning dialog; it ignores the result.
        /// </summary>
        public void GeneralWarningDialogCallBackCommand(UserInteractionResults callBackResult)
        {
        }

        /// <summary>
        /// Each call makes a new view, but every view shares the single border intersection model.
        /// </summary>
        protected BorderIntersectionView GetBorderIntersectionView()
        {
            BorderIntersectionViewModel viewModel = GetBorderIntersectionViewModel();

            BorderIntersectionView view = new BorderIntersectionView()
            {
                DataContext = viewModel,
            };

            return view;
        }
        /// <summary>
        /// Stays null until GetBorderIntersectionViewModel has been called once.
        /// </summary>
        public BorderIntersectionViewModel BorderIntersectionViewModel => m_borderIntersectionViewModel;

        /// <summary>
        /// Created lazily from the current FlightDataController; later calls return the same
        /// instance even if the controller changes.
        /// </summary>
        public BorderIntersectionViewModel GetBorderIntersectionViewModel()
        {
            if (m_borderIntersectionViewModel == null)
            {
                m_borderIntersectionViewModel = new BorderIntersectionViewModel(FlightDataController);
            }

            return m_borderIntersectionViewModel;
        }


        /// <summary>
        /// Returns null when there is no controller or no flight spec; otherwise makes a new model
        /// on each call.
        /// </summary>
        protected ATCInfoViewModel CreateATCInfoViewModel()
        {
            if (FlightDataController?.FlightSpec == null)
                return null;

            return new ATCInfoViewModel(FlightDataController);
        }

        private void FlightRouteSelectorChanged(object sender, EventArgs e)
        {
            MessageBox.Show("Who's there? Sender: " + sender.ToString());
        }

        /// <summary>
        /// Compares the server version from GetCBVersion with 2.4.12: "2.5.0" gives true and
        /// "2.4.11" gives false. "2.4" parses with build -1 and compares lower, so it also gives
        /// false. Any failure, including an unparsable version string, is logged and gives false.
        /// The service is disposed on every path.
        /// </summary>
        private bool IsApgRunwayAnalysisWebEnabled()
        {
            try
            {
                using (IPPSToCrewBriefingService pPSToCrewBriefingService = WebServiceFactoryFacade.GetPPSToCrewBriefingService())
                {
                    Version serverVersion = Version.Parse(pPSToCrewBriefingService.GetCBVersion(user));
                    Version modeVersion = new Version(2, 4, 12);

                    return serverVersion >= modeVersion;
                }
            }
            catch (Exception e)
            {
                m_log.FatalErrorFormat("An exception occurred while checking CrewBriefing version for APG Runway Analysis. '{0}'", e.Message);
                return false;
            }

        }

        /// <summary>
        /// Provider priority is APG, then GarneRix, then the no-analysis model. A user licensed for
        /// both always gets APG.
        /// </summary>
        private RunwayAnalysisViewModel CreateRunwayAnalysisViewModel()
        {
            // The version check runs only in the APG branch, so it is skipped for users without
            // that licence.
            RunwayAnalysisViewModel result;

            if (IsAPGLicenseEnabled())
            {
                result = new APGRunwayAnalysisViewModel(FlightDataController, IsApgRunwayAnalysisWebEnabled());
            }
            else if (IsGarneRixLicenseEnabled())
            {
                result = new GarneRixRunwayAnalysisViewModel(FlightDataController);
            }
            else
            {
                result = new NoRunwayAnalysisViewModel(FlightDataController);
            }

            // Handlers are attached after initialization, so they see only calculation events
            // raised from then on.
            result.InitializeRunwayAnalysisViewModel();

            // Re-evaluates the TLR command on start and finish so its enabled state follows the
            // running calculation.
            result.RWACalculationStarted += (o, e) => { CreateRWATLRCommand.RaiseCanExecuteChanged(); };
            result.RWACalculationCompleted += (o, e) => { CreateRWATLRCommand.RaiseCanExecuteChanged(); };

            return result;
        }

        /// <summary>
        /// No controller, no licence or no module list gives false. The cast assumes the controller
        /// is a CDataController; any other type throws inside the try and is logged as false.
        /// </summary>
        private bool IsAPGLicenseEnabled()
        {
            try
            {
                if (FlightDataController == null)
                    return false;

                IUserLicense userLicense = ASConfiguration.EApplication.GenericInstance.GetUserLicenseManager().GetUserLicense(((CDataController)FlightDataController).User, true);
                if (userLicense != null && userLicense.LicensedModules != null)
                {
                    return userLicense.LicensedModules.APGRunwayAnalysis;
                }
                return false;
            }
            catch (Exception e)
            {
                m_log.FatalErrorFormat("An exception occurred while checking APGRunwayAnalysis license. '{0}'", e.Message);
                return false;
            }
        }

        /// <summary>
        /// Same fallback rules as the APG licence check, reading the GarneRix module flag.
        /// </summary>
        private bool IsGarneRixLicenseEnabled()
        {
            try
            {
                if (FlightDataController == null)
                    return false;

                // Same lookup as the APG check, with the same cast and the same fallback to false.
                IUserLicense userLicense = ASConfiguration.EApplication.GenericInstance.GetUserLicenseManager().GetUserLicense(((CDataController)FlightDataController).User, true);
                if (userLicense != null && userLicense.LicensedModules != null)
                {
                    return userLicense.LicensedModules.GarneRixRunwayAnalysis;
                }
                return false;
            }
            catch (Exception e)
            {
                m_log.FatalErrorFormat("An exception occurred while checking GarneRixRunwayAnalysis license. '{0}'", e.Message);
                return false;
            }
        }

        /// <summary>
        /// A flight returning to its departure airport with a flight level above zero may move to
        /// the next guide step without full validation. Otherwise IsFlightValid decides, which may
        /// also post the wind warning.
        /// </summary>
        public bool CanAcceptGuideChange(GuideItemChange guideChange)
        {
            //Allow change to the next step when departure airport is destination airport and flight level > 0
            if ((this.DepartureAirport == this.DestinationAirport) && this.Flightlevel > 0)
            {
                return true;
            }

            return IsFlightValid();
        }

        /// <summary>
        /// IsFlightValid runs first, with its wind-warning side effects. An invalid flight is
        /// downgraded to Warning only when the cause can be an invalid FMS provider in the flight
        /// spec.
        /// </summary>
        public ValidationState GetValidationState()
        {
            if (IsFlightValid())
                return ValidationState.Valid;

            if (this.FlightDataController != null && !this.FlightDataController.FlightSpec.IsFMSProviderValid)
                return ValidationState.Warning;

            return ValidationState.Invalid;
        }

        /// <summary>
        /// The previous wind warning is cleared first, so after a successful check none remains and
        /// after a failed wind check exactly one is shown.
        /// </summary>
        public bool IsFlightValid()
        {
            ResetWindNotValidWarning();

            if (FlightDataController == null)
                return false;

            if (!FlightDataController.IsFlightValid())
                return false;

            if (!IsWindStatusValid(FlightDataController.FlightSpec))
            {
                SetWindNotValidWarning();
                return false;
            }

            return true;
        }

        /// <summary>
        /// Posts a warning only when WindWarningContent has text, and keeps its id so the next
        /// validation can remove it.
        /// </summary>
        private void SetWindNotValidWarning()
        {
            //Remove existing warning
            ResetWindNotValidWarning();

            if (!String.IsNullOrEmpty(WindWarningContent))
            {
                string warningMessage = "NO UPPER WIND DATA FOUND.  PLEASE RUN THE PPS8LIVEUPDATE UNDER WINDOWS TASK SCHEDULER TO UPDATE WINDS";
                var departureTime = this.FlightDataController.FlightSpec.DepartureTime;
                // Departures more than 36 hours after now get the second message; exactly 36 hours
                // gives CompareTo 0 and keeps the first. The comparison uses raw ticks and ignores
                // DateTimeKind, so DepartureTime is taken as UTC.
                if (departureTime.CompareTo(DateTime.UtcNow.AddHours(36)) > 0)
                {
                    warningMessage = "NO UPPER WIND DATA FOUND. PLEASE USE HISTORICAL/FIXED WIND IF PLANNING MORE THAN 36HRS IN THE FUTURE";
                }
                m_LastWarningMessageWindNotValidGuid = CInfoErrorController.Instance.SendMessage(ErrorLevel.Warning, warningMessage, this.FlightDataController?.FlightSpec?.UniqueId);
            }
        }

        /// <summary>
        /// Guid.Empty marks that no wind warning is outstanding; resetting it stops the same
        /// notification being removed twice.
        /// </summary>
        private void ResetWindNotValidWarning()
        {
            if (m_LastWarningMessageWindNotValidGuid != Guid.Empty)
            {
                CInfoErrorController.Instance.RemoveNotification(m_LastWarningMessageWindNotValidGuid);
                m_LastWarningMessageWindNotValidGuid = Guid.Empty;
            }
        }
    }
}
