/*
 * Drives a preview pane that shows a single-engine operations PDF built by the flight data
 * controller. The constructor subscribes to the controller's PDF-path, flight-log and
 * flight-specification events, and Update turns them into signals on the lazily created preview
 * item. RefreshPreview, the preview's refresh callback, asks the controller for a new report only
 * when the data is complete, no run is pending, and the current request snapshot differs from the
 * stored one. The stored snapshot and the in-flight flag are the shared state; the path-changed
 * event or a PDF exception clears the flag.
 */
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Controller.FlightDataController.Exceptions;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.PDFViewer.TelerikPdfViewer;
using SelnoTix.UIUtilities.Preview_Control;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.IO;
using System.Linq;
using System.Linq.Expressions;
using System.Windows;
using System.Windows.Data;
namespace SelnoTix.FlightPlanning.ViewModel
{
    public class SingleEngineOpsViewModel : ASViewModelBase,
        IObserver,
        IPreviewEnabledViewModel
    {
        private ASPreviewItem m_PreviewItem;
        protected bool m_IsGeneratingPdf;
        protected readonly CFlightDataController m_FlightDataController;
        protected readonly object m_PDFLock = new object();
        protected SingleEngineOpsPDFRequestData PDFRequestData;

        /// <summary>
        /// CreatePreviewContent uses m_PropertyPath as a binding path on this view model, so it
        /// must name a public property here; the constructor sets it to SingleEngineOpsPdfPath.
        /// </summary>
        protected string m_PropertyPath = "???";
        protected string m_Header = "???";

        public SingleEngineOpsViewModel(CFlightDataController flightDataController)
        {
            m_FlightDataController = flightDataController;

            m_PropertyPath = @"SingleEngineOpsPdfPath";
            m_Header = "Single Engine Operations";

            // Update reacts to these three events; PDF generation failures go to
            // HandleGenerationException instead.
            m_FlightDataController.Subscribe(this, CFlightDataController.SingleEngineOpsPDFPathChanged);
            m_FlightDataController.Subscribe(this, CFlightDataController.FlightLogChangedEvent);
            m_FlightDataController.Subscribe(this, CFlightDataController.FlightSpecificationChangedEvent);
            m_FlightDataController.RegisterForExceptionNotification<ASFlightDataControllerPDFException>(HandleGenerationException);

            // Reading PreviewItem creates it on first access, so when the data is already complete
            // at construction the preview is told right away that it can render.
            if (IsDataAvailable && PreviewItem != null)
            {
                PreviewItem.SignalNewDataAvailable();
            }
        }

        /// <summary>
        /// The item's callbacks tie it back to this view model: GenerateUIElement builds the viewer
        /// and RefreshContent starts generation.
        /// </summary>
        public ASPreviewItem PreviewItem => m_PreviewItem ??
                                            (m_PreviewItem =
                                                new ASPreviewItem()
                                                {
                                                    Header = m_Header,
                                                    GenerateUIElement = CreatePreviewContent,
                                                    RefreshContent = RefreshPreview
                                                });

        private UIElement CreatePreviewContent()
        {
            // Setting DataContext to this view model lets the path binding below resolve to
            // SingleEngineOpsPdfPath, which updates whenever Update raises its property change.
            var viewer =
                new Viewer(FlightSpec.User, m_Header)
                {
                    DataContext = this,
                    PDFSaveFileName = FlightSpec.CreateDefaultFilename() + @" - SingleEngineOps"
                };
            Binding pdfFilePathBinding = new Binding() { Path = new PropertyPath(m_PropertyPath) };
            viewer.SetBinding(Viewer.PDFFilePathProperty, pdfFilePathBinding);
            return viewer;
        }

        public void RefreshPDFSaveFileName(string fileName)
        {
            // Reaches the viewer through the target object of the GenerateUIElement delegate and
            // that object's preview item; any exception from the casts or lookups is ignored and
            // the save name stays as it was.
            try
            {
                ((Viewer)((SingleEngineOpsViewModel)PreviewItem.GenerateUIElement.Target).PreviewItem.UIElement).PDFSaveFileName = fileName + " - SingleEngineOps";
            }
            catch (Exception) { }
        }

        public IEFlightSpecification FlightSpec => m_FlightDataController?.FlightSpec;
        public void RefreshPreview()
        {
            lock (m_PDFLock)
            {
                // Example: complete data, no run pending, and a stored snapshot equal to a fresh
                // one gives no new request, so repeated refreshes with unchanged data cost
                // nothing.
                if (IsDataAvailable && !m_IsGeneratingPdf && ShouldRestartPdfGeneration)
                {
                    // The flag is set and the snapshot stored before the controller call, all
                    // under the lock, so a second refresh cannot start another run for the same
                    // data.
                    m_IsGeneratingPdf = true;
                    PDFRequestData = GetPDFRequestData();
                    m_FlightDataController.UpdateSingleEngineOpsReport();
                }
            }
        }

        public void OnExceptionoccurred(ASException ex)
        {
        }

        public bool Update(ISubject source, IEvent raisedEvent, System.EventArgs args = null)
        {
            // Missing data outranks every event: the flag is cleared and the preview shows no
            // data.
            if (!IsDataAvailable)
            {
                m_IsGeneratingPdf = false;
                PreviewItem.SignalDataNotAvailable();
                RefreshPreview();
            }
            else if (raisedEvent.Equals(CFlightDataController.SingleEngineOpsPDFPathChanged))
            {
                lock (m_PDFLock)
                {
                    // A path change marks the end of a run; the preview is signalled only when the
                    // file exists, but the property change is raised either way so the bound
                    // viewer picks up the new value.
                    m_IsGeneratingPdf = false;
                    if (!string.IsNullOrEmpty(SingleEngineOpsPdfPath) && File.Exists(SingleEngineOpsPdfPath))
                    {
                        PreviewItem.SignalNewDataAvailable();
                    }
                    RaisePropertyChanged(() => SingleEngineOpsPdfPath);
                }
            }
            else if ((raisedEvent.Equals(CFlightDataController.FlightLogChangedEvent) ||
                      raisedEvent.Equals(CFlightDataController.FlightSpecificationChangedEvent)) && ShouldRestartPdfGeneration)
            {
                // Only signals the preview; the request itself is made later in RefreshPreview.
                PreviewItem.SignalNewDataAvailable();
            }

            return true;
        }

        public string SingleEngineOpsPdfPath => m_FlightDataController.SingleEngineOpsPDFPath;

        /// <summary>
        /// All references must be set and the destination airport list must hold at least one
        /// entry; an empty list counts as no data.
        /// </summary>
        private bool IsDataAvailable => m_FlightDataController.FlightLog != null &&
                                        m_FlightDataController.FlightSpec != null &&
                                        m_FlightDataController.FlightSpec.DepartureAirport != null &&
                                        m_FlightDataController.FlightSpec.DestinationAirport != null &&
                                        (FlightSpec as EFlightSpecification).DestinationSingleEngineOpsData != null &&
                                        (FlightSpec as EFlightSpecification).DestinationSingleEngineOpsData.
                                            SingleEngineOpsAirportList != null &&
                                        (FlightSpec as EFlightSpecification).DestinationSingleEngineOpsData.SingleEngineOpsAirportList.Any();

        /// <summary>
        /// A failed generation releases the in-flight flag and drops the stored snapshot, so a
        /// later refresh can retry with the same data.
        /// </summary>
        public void HandleGenerationException(ASException ex)
        {
            PreviewItem.SignalDataNotAvailable();
            PDFRequestData = null;
            m_IsGeneratingPdf = false;
        }

        /// <summary>
        /// Example: after an exception the snapshot is null, so this is true; with a stored
        /// snapshot it relies on the request data's Equals against a fresh one.
        /// </summary>
        private bool ShouldRestartPdfGeneration => PDFRequestData == null || !PDFRequestData.Equals(GetPDFRequestData());

        private SingleEngineOpsPDFRequestData GetPDFRequestData()
        {
            // Built fresh from the controller's current state each call, so comparisons always see
            // the latest data.
            var requestData = new SingleEngineOpsPDFRequestData();
            requestData.Initialize(m_FlightDataController);
            return requestData;
        }
    }
}
