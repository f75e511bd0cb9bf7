/*
 * Drives the WX PDF preview for the current flight. It observes the flight data controller for PDF
 * path, flight log and specification changes, and gives an ASPreviewItem a factory for a PDF
 * viewer bound to WXPdfPath. RefreshPreview starts WX generation only when a flight log and a
 * specification with both airports exist, no run is active, and the request data differs from the
 * last request. A WXPDFPathChanged event ends a run; a PDF exception also ends it and clears the
 * stored request so the next refresh tries again.
 */
using System;
using System.Windows;
using System.Windows.Data;

using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.PDFViewer.TelerikPdfViewer;
using SelnoTix.FlightPlanning;
using SelnoTix.Controller.FlightDataController.Exceptions;

using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.FlightPlanningViewBaseClasses.Validation;
using SelnoTix.FlightPlanningViewBaseClasses.Enums;
using SelnoTix.Utility.ASErrorHandling;
using System.Windows.Controls;
using SelnoTix.UIUtilities.Preview_Control;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public partial class WXViewModel : ASViewModelBase, IObserver,
                               IGuideEnabledViewModel,
                               IPreviewEnabledViewModel
    {
        protected readonly CFlightDataController m_FlightDataController;
        protected ASPreviewItem m_PreviewItem;
        protected bool m_IsGeneratingPdf;
        protected WxPDFRequestData PDFRequestData;

        /// <summary>
        /// Guards m_IsGeneratingPdf and PDFRequestData between RefreshPreview and the path-changed
        /// handler.
        /// </summary>
        protected readonly Object m_PDFLock = new Object();
        /// <summary>
        /// Placeholder values that the constructor replaces. m_PropertyPath names the property the
        /// viewer binds to.
        /// </summary>
        protected String m_PropertyPath = "???";
        protected String m_Header = "???";

        public WXViewModel(CFlightDataController flightDataController)
        {
            m_FlightDataController = flightDataController;
            m_PropertyPath = "WXPdfPath";
            m_Header = "WX";

            m_FlightDataController.Subscribe(this, CFlightDataController.WXPDFPathChanged            , false);
            m_FlightDataController.Subscribe(this, CFlightDataController.FlightLogChangedEvent        , false);
            m_FlightDataController.Subscribe(this, CFlightDataController.FlightSpecificationChangedEvent , false);

            m_FlightDataController.RegisterForExceptionNotification<ASFlightDataControllerPDFException>(HandleGenerationException);

            // If the flight data is already complete, the preview is told new data exists.
            // PreviewItem creates the item on first access.
            if (IsDataAvailable)
            {
                PreviewItem?.SignalNewDataAvailable();
            }
        }

        /// <summary>
        /// Resets state after a failed PDF run. Clearing PDFRequestData makes
        /// ShouldRestartPdfGeneration true for the next refresh.
        /// </summary>
        public void HandleGenerationException(ASException ex)
        {
            PreviewItem.SignalDataNotAvailable();
            PDFRequestData = null;
            m_IsGeneratingPdf = false;
        }
        
        public UIElement CreatePreviewContent()
        {
            var viewer = new Viewer(FlightSpec.User, m_Header)
                                    {
                                         DataContext = this,
                                         PDFSaveFileName = $"{FlightSpec.CreateDefaultFilename()} - WX",
                                    };
            // The viewer's file path binds to the property named by m_PropertyPath on this view
            // model, so WXPdfPath changes reach it.
            var pdfPathPropertyBinding = new Binding { Path = new PropertyPath(m_PropertyPath) };
            viewer.SetBinding(Viewer.PDFFilePathProperty, pdfPathPropertyBinding);

            return viewer;
        }

        /// <summary>
        /// Reaches the viewer through the preview item's factory target and a chain of casts. Any
        /// exception, such as the viewer not being created yet, is ignored.
        /// </summary>
        public void RefreshPDFSaveFileName(String fileName)
        {
            try
            {
                ((Viewer)((WXViewModel)PreviewItem.GenerateUIElement.Target).PreviewItem.UIElement).PDFSaveFileName = $"{fileName} - WX";
            }
            catch (Exception) { }
        }

        #region Properties

        public IEFlightSpecification FlightSpec
        {
            get { return m_FlightDataController == null ? null : m_FlightDataController.FlightSpec; }
        }

        /// <summary>
        /// Created lazily on first read and then reused. RefreshContent points at RefreshPreview.
        /// </summary>
        public ASPreviewItem PreviewItem
        {
            get { return m_PreviewItem ?? (m_PreviewItem = new ASPreviewItem { Header = m_Header, GenerateUIElement = CreatePreviewContent, RefreshContent = RefreshPreview }); }
        }
       
        public void RefreshPreview()
        {
            lock (m_PDFLock)
            {
                // Example: after a run for an unchanged flight finishes, the new snapshot equals
                // PDFRequestData. No second run starts until the log or specification changes it.
                if (IsDataAvailable && !m_IsGeneratingPdf && ShouldRestartPdfGeneration)
                {
                    m_IsGeneratingPdf = true;
                    PDFRequestData = GetPDFRequestData();
                    m_FlightDataController.StartWXGeneration();
                }
            }
        }

        public void OnExceptionoccurred(ASException ex)
        {
        }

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

        /// <summary>
        /// Observer callback that always returns true. When data is missing, it clears the
        /// generating flag and marks the preview empty. The RefreshPreview call then starts no run
        /// because IsDataAvailable is checked again.
        /// </summary>
        public bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
        {
            if (!IsDataAvailable)
            {
                m_IsGeneratingPdf = false;
                PreviewItem.SignalDataNotAvailable();
                RefreshPreview();
            }
            else
            {
                if (raisedEvent.Equals(CFlightDataController.WXPDFPathChanged))
                {
                    lock (m_PDFLock)
                    {
                        // A new PDF path means the run finished, so the flag is cleared under the
                        // lock and bindings to WXPdfPath are refreshed.
                        m_IsGeneratingPdf = false;
                        RaisePropertyChanged(() => WXPdfPath);
                    }
                }
                else if (raisedEvent.Equals(CFlightDataController.FlightLogChangedEvent)
                         || raisedEvent.Equals(CFlightDataController.FlightSpecificationChangedEvent))
                {
                    // Only a real change in request data marks the preview as having new data. The
                    // run itself waits for RefreshPreview.
                    if (ShouldRestartPdfGeneration)
                    {
                        PreviewItem.SignalNewDataAvailable();
                    }
                }
            }
            return true;
        }

        public String WXPdfPath { get { return m_FlightDataController.WXPDFPath; } }

        private bool IsDataAvailable => m_FlightDataController.FlightLog != null
                                        && m_FlightDataController.FlightSpec != null
                                        && m_FlightDataController.FlightSpec.DepartureAirport != null
                                        && m_FlightDataController.FlightSpec.DestinationAirport != null;

        /// <summary>
        /// Compares the stored request with a fresh snapshot via WxPDFRequestData.Equals. Null
        /// means no run has been requested or the last one failed.
        /// </summary>
        private bool ShouldRestartPdfGeneration => PDFRequestData == null || !PDFRequestData.Equals(GetPDFRequestData());

        private WxPDFRequestData GetPDFRequestData()
        {
            var requestData = new WxPDFRequestData();
            requestData.Initialize(m_FlightDataController);
            return requestData;
        }

        #endregion
    }
}
