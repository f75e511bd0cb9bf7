/*
 * Shows the NOTAMS PDF of the current flight in a preview pane while the flight data controller
 * produces the file. RefreshPreview, under m_PDFLock, starts a generation only when flight data is
 * present, none is running and the request data differs from the snapshot of the last start. When
 * the controller raises NOTAMSPDFPathChanged, Update clears the running flag and raises
 * PropertyChanged for NOTAMSPdfPath, which the viewer binds to. Flight log and specification
 * changes signal new data only when the request data changed, and a generation exception clears
 * the snapshot so the next refresh starts again.
 */
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Controller.FlightDataController.Exceptions;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.FlightPlanningViewBaseClasses.Enums;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.FlightPlanningViewBaseClasses.Validation;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.PDFViewer.TelerikPdfViewer;
using SelnoTix.UIUtilities.Preview_Control;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using System;
using System.Windows.Data;
using PdfView = SelnoTix.UIUtilities.PDFViewer.TelerikPdfViewer.Viewer;
namespace SelnoTix.FlightPlanning.ViewModel
{
    public class NOTAMSViewModel : ASViewModelBase, IObserver, IGuideEnabledViewModel, IPreviewEnabledViewModel
    {
        protected readonly SelnoTix.Controller.FlightDataController.CFlightDataController m_FlightDataController;
        protected SelnoTix.UIUtilities.Preview_Control.ASPreviewItem m_PreviewItem;
        /// <summary>
        /// Set when a generation starts and cleared when the path arrives, the data goes missing or
        /// generation fails; RefreshPreview and the path branch of Update change it under
        /// m_PDFLock.
        /// </summary>
        protected bool m_IsGeneratingPdf;
        protected readonly object m_PDFLock = new object();
        /// <summary>
        /// Binding path for the viewer's PDF file path; the constructor sets it to the
        /// NOTAMSPdfPath property name, so renaming that property breaks the binding.
        /// </summary>
        protected string m_PropertyPath = "???";
        protected string m_Header = "???";
        /// <summary>
        /// Snapshot of the inputs of the last started generation; null means none has started or
        /// the last one failed.
        /// </summary>
        protected NotamPDFRequestData PDFRequestData;

        #region Constructors
        public NOTAMSViewModel(SelnoTix.Controller.FlightDataController.CFlightDataController flightDataController) : base()
        {
            this.m_FlightDataController = flightDataController;
            this.m_PropertyPath = "NOTAMSPdfPath";
            this.m_Header = "NOTAMS";

            m_FlightDataController.Subscribe(this, CFlightDataController.NOTAMSPDFPathChanged);
            m_FlightDataController.Subscribe(this, CFlightDataController.FlightLogChangedEvent);
            m_FlightDataController.Subscribe(this, CFlightDataController.FlightSpecificationChangedEvent);
            m_FlightDataController.RegisterForExceptionNotification<ASFlightDataControllerPDFException>(HandleGenerationException);

            // PreviewItem is created on first access, so only IsDataAvailable decides the signal.
            if (IsDataAvailable && this.PreviewItem != null)
                this.PreviewItem.SignalNewDataAvailable();
        }

        #endregion

        #region IPreviewEnabledViewModel Implementation


        public void HandleGenerationException(ASException ex)
        {
            PreviewItem.SignalDataNotAvailable();
            // Clearing the snapshot makes ShouldRestartPdfGeneration true, so the next
            // RefreshPreview retries the generation.
            PDFRequestData = null;
            m_IsGeneratingPdf = false;
        }

        public System.Windows.UIElement CreatePreviewContent()
        {
            // Reads FlightSpec without a null check, so a flight specification must be loaded when
            // the preview builds its view.
            var view = new PdfView(FlightSpec.User, m_Header) { DataContext = this, PDFSaveFileName = FlightSpec.CreateDefaultFilename() + " - NOTAM" };
            // The path resolves against the DataContext, so the viewer follows NOTAMSPdfPath and
            // updates when PropertyChanged is raised for it.
            var binding = new Binding() { Path = new System.Windows.PropertyPath(m_PropertyPath) };
            view.SetBinding(PdfView.PDFFilePathProperty, binding);
            return view;
        }

        public void RefreshPDFSaveFileName(string fileName)
        {
            try
            {
                // GenerateUIElement points to CreatePreviewContent, so its Target is this
                // instance; if the view is not built yet, the null reference is caught and the
                // call has no effect.
                var viewModel = (PreviewItem.GenerateUIElement.Target as NOTAMSViewModel);
                var view = viewModel.PreviewItem.UIElement as PdfView;
                view.PDFSaveFileName = fileName + " - NOTAM";
            }
            catch (Exception e)
            {

            }
        }

        public IEFlightSpecification FlightSpec
        {
            get
            {
                if (m_FlightDataController != null)

                    return m_FlightDataController.FlightSpec;
                else
                    return null;
            }
        }

        public SelnoTix.UIUtilities.Preview_Control.ASPreviewItem PreviewItem
        {
            get
            {

                return m_PreviewItem ?? (m_PreviewItem = new ASPreviewItem()
                {
                    Header = m_Header,
                    GenerateUIElement = CreatePreviewContent,
                    RefreshContent = RefreshPreview
                });
            }
        }

        /// <remarks>
        /// The refresh will run in a seperate thread as the generation of the PDF might take longer and we don't want to lock
        /// the guiupdate until the generation has finished.
        /// </remarks>
        public void RefreshPreview()
        {
            lock (this.m_PDFLock)
            {
                if (IsDataAvailable && !m_IsGeneratingPdf && ShouldRestartPdfGeneration)
                {
                    // The lock as well as the boolean do not neccessarily should prevent two instances of the generation, since this 
                    // limitation already is ensured in the flight data controller.
                    // It more or less ensures, that the generation is restarted if the data available in the viewmodel changes
                    // while the generation is running.
                    m_IsGeneratingPdf = true;
                    // The snapshot is taken before the start, so data that changes during
                    // generation no longer equals it and a later refresh restarts.
                    PDFRequestData = GetPDFRequestData();
                    m_FlightDataController.StartNOTAMSGeneration();
                }
            }
        }
        #endregion //IPreviewEnabledViewModel Implementation

        #region IObserver Implementation
        public bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
        {

            if (!IsDataAvailable)
            {
                // With data missing the flag is cleared, and RefreshPreview then starts nothing
                // because IsDataAvailable is false.
                m_IsGeneratingPdf = false;
                this.PreviewItem.SignalDataNotAvailable();
                RefreshPreview();
            }
            else if (raisedEvent.Equals(CFlightDataController.NOTAMSPDFPathChanged))
            {
                // Same lock as RefreshPreview, so this reset cannot interleave with its check and
                // set of the flag.
                lock (this.m_PDFLock)
                {
                    m_IsGeneratingPdf = false;
                    this.RaisePropertyChanged(() => this.NOTAMSPdfPath);
                }
            }
            else if (raisedEvent.Equals(CFlightDataController.FlightLogChangedEvent) ||
                     raisedEvent.Equals(CFlightDataController.FlightSpecificationChangedEvent))
            {
                // If the new request data equals the snapshot, no signal is sent and the current
                // PDF stays.
                if (ShouldRestartPdfGeneration)
                    this.PreviewItem.SignalNewDataAvailable();
            }

            return true; //return true since we are not interested in chains in the observer pattern
        }

        public void OnExceptionoccurred(SelnoTix.Utility.ASErrorHandling.ASException ex)
        {
        }
        #endregion IObserver Implementation

        #region IGuidedEnabledViewModel Implementation
        /// <summary>
        /// No guide change is accepted; the validation state is the default value and guide
        /// selection changes are ignored.
        /// </summary>
        public bool CanAcceptGuideChange(GuideItemChange guideChange)
        {
            return false;
        }

        public ValidationState GetValidationState()
        {
            return default(ValidationState);
        }

        public void SelectedGuideItemChanged(GuideItemTypes selectedGuideType)
        {
        }
        #endregion //IGuidedEnabledViewModel Implementation

        #region public read-only properties

        public string NOTAMSPdfPath
        {
            get
            {
                // Read from the controller on each access; this instance stores no path itself.
                return m_FlightDataController.NOTAMSPDFPath;
            }
        }

        #endregion

        private bool IsDataAvailable
        {
            get
            {
                // Both airports are required besides the flight log and specification.
                return (m_FlightDataController.FlightLog != null &&
                        m_FlightDataController.FlightSpec != null &&
                        m_FlightDataController.FlightSpec.DepartureAirport != null &&
                        m_FlightDataController.FlightSpec.DestinationAirport != null);
            }
        }

        private bool ShouldRestartPdfGeneration
        {
            get
            {
                // No snapshot gives true; otherwise a fresh request data object is built and
                // compared with Equals, true only when they differ.
                return this.PDFRequestData == null || !this.PDFRequestData.Equals(this.GetPDFRequestData());
            }
        }

        private NotamPDFRequestData GetPDFRequestData()
        {
            var requestData = new NotamPDFRequestData();
            requestData.Initialize(this.m_FlightDataController);
            return requestData;
        }
    }
}
