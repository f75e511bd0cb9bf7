/*
 * Shows the controller's risk assessment PDF in a preview pane, but only for users whose license
 * includes the risk assessment module. The constructor subscribes to three controller events and
 * to PDF generation exceptions, and the lazily built PreviewItem wires CreatePreviewContent and
 * RefreshPreview into the preview. RefreshPreview takes a snapshot of the request data under a
 * lock, sets a generating flag and asks the controller to rebuild the assessments. Update clears
 * that flag when the PDF path changes and signals new data, while flight log or specification
 * changes signal only when the snapshot is out of date. HandleGenerationException resets the flag
 * and the snapshot so that the next refresh requests again.
 */
using System;
using System.Linq.Expressions;
using System.Windows;
using System.Windows.Data;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.Preview_Control;
using SelnoTix.UIUtilities.PDFViewer.TelerikPdfViewer;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Controller.FlightDataController;
using ASInterfaces.UserInterfaces;
using SelnoTix.Controller.FlightDataController.Exceptions;
using ASConfiguration;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public class RiskAssessmentViewModel : ASViewModelBase, IObserver, IPreviewEnabledViewModel
    {
        protected readonly CFlightDataController m_FlightDataController;
        protected ASPreviewItem m_PreviewItem;

        /// <summary>
        /// Set by RefreshPreview and cleared by the path-changed event, by unavailable data or by a
        /// generation exception, so that only one request is outstanding at a time.
        /// </summary>
        protected bool m_IsGeneratingPdf;
        /// <summary>
        /// Snapshot taken at the last request; a null value makes ShouldRestartPdfGeneration true,
        /// so the next refresh always requests.
        /// </summary>
        protected PDFRequestData PDFRequestData;
        /// <summary>
        /// Guards the check-and-set of m_IsGeneratingPdf in RefreshPreview against the flag reset
        /// in Update's path-changed branch.
        /// </summary>
        protected readonly object m_PDFLock = new object();

        /// <summary>
        /// Both fields keep their initial values when the module is unlicensed, because the
        /// constructor returns before assigning them.
        /// </summary>
        protected string m_PropertyPath = "???";
        protected string m_Header = "???";

        public RiskAssessmentViewModel(CFlightDataController flightDataController)
        {
            m_FlightDataController = flightDataController;

            // Without a license no subscriptions are made, so the instance never reacts to
            // controller events.
            if (!EnableRiskAssessment())
            {
                return;
            }

            m_PropertyPath = "RiskAssessmentPdfPath";
            m_Header = "Risk Assessment";

            m_FlightDataController.Subscribe(this, CFlightDataController.RiskAssessmentPdfPathChanged, false);
            m_FlightDataController.Subscribe(this, CFlightDataController.FlightLogChangedEvent, false);
            m_FlightDataController.Subscribe(this, CFlightDataController.FlightSpecificationChangedEvent, false);
            m_FlightDataController.RegisterForExceptionNotification<ASFlightDataControllerPDFException>(HandleGenerationException);

            // The header must be assigned before this first PreviewItem access, because the lazy
            // getter copies m_Header only once, when it creates the item.
            if (IsDataAvailable && PreviewItem != null)
            {
                PreviewItem.SignalNewDataAvailable();
            }
        }

        /// <summary>
        /// Returns false for a null controller, a null user or a license without modules, and it
        /// runs on every IsDataAvailable check.
        /// </summary>
        public bool EnableRiskAssessment()
        {
            var user = m_FlightDataController?.User;
            if (user == null) return false;

            var license = EApplication.GenericInstance.GetUserLicenseManager().GetUserLicense(user, true);
            if (license?.LicensedModules == null) return false;

            return license.LicensedModules.RiskAssessment;
        }
        public void HandleGenerationException(ASException ex)
        {
            // Setting PDFRequestData to null guarantees that the next RefreshPreview passes the
            // ShouldRestartPdfGeneration test.
            PreviewItem.SignalDataNotAvailable();
            PDFRequestData = null;
            m_IsGeneratingPdf = false;
        }

        /// <summary>
        /// Returns null when unlicensed; otherwise the viewer's DataContext is this instance, so
        /// the binding path resolves against RiskAssessmentPdfPath.
        /// </summary>
        public UIElement CreatePreviewContent()
        {
            if (!EnableRiskAssessment())
            {
                return null;
            }

            var viewer = new Viewer
            {
                DataContext = this,
                PDFSaveFileName = $"{FlightSpec.CreateDefaultFilename()} - Risk Assessment",
            };
            var binding = new Binding { Path = new PropertyPath(m_PropertyPath) };
            viewer.SetBinding(Viewer.PDFFilePathProperty, binding);
            return viewer;
        }

        /// <summary>
        /// Refresh the PDF viewer with the new file name
        /// </summary>
        public void RefreshPDFSaveFileName(string fileName)
        {
            try
            {
                // Reaches the viewer through the instance that owns the GenerateUIElement
                // delegate; any failed cast or null is ignored, which leaves the name unchanged.
                Viewer riskAssesmentViewer = (Viewer)((RiskAssessmentViewModel)PreviewItem.GenerateUIElement.Target).PreviewItem.UIElement;
                riskAssesmentViewer.PDFSaveFileName = $"{fileName} - Risk Assessment";
            }
            catch (Exception)
            {

            }
        }

        public IEFlightSpecification FlightSpec
        {
            get
            {
                return m_FlightDataController?.FlightSpec;
            }
        }

        public ASPreviewItem PreviewItem
        {
            get
            {
                return m_PreviewItem ??
                       (m_PreviewItem = new ASPreviewItem
                       {
                           Header = m_Header,
                           GenerateUIElement = CreatePreviewContent,
                           RefreshContent = RefreshPreview
                       });
            }
        }

        /// <summary>
        /// All three conditions must hold; for example, if nothing has changed since the last
        /// request, the fresh snapshot equals the stored one and no request is made.
        /// </summary>
        public void RefreshPreview()
        {
            lock (m_PDFLock)
            {
                if (IsDataAvailable && !m_IsGeneratingPdf && ShouldRestartPdfGeneration)
                {
                    m_IsGeneratingPdf = true;

                    // The snapshot is taken before the request, so changes made during generation
                    // make the next comparison differ.
                    PDFRequestData = GetPDFRequestData();
                    m_FlightDataController.UpdateRiskAssesments();
                }
            }
        }

        public void OnExceptionoccurred(ASException ex)
        {
        }

        /// <summary>
        /// Availability is checked first, so any event arriving while data is missing resets the
        /// flag and marks the preview unavailable; RefreshPreview then requests only if the data
        /// has become available in the meantime.
        /// </summary>
        public bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
        {
            if (!IsDataAvailable)
            {
                m_IsGeneratingPdf = false;
                PreviewItem.SignalDataNotAvailable();
                RefreshPreview();
            }
            else if (raisedEvent.Equals(CFlightDataController.RiskAssessmentPdfPathChanged))
            {
                lock (m_PDFLock)
                {
                    m_IsGeneratingPdf = false;

                    // Notifies the viewer binding that reads RiskAssessmentPdfPath.
                    RaisePropertyChanged(() => RiskAssessmentPdfPath);

                    if (IsDataAvailable)
                    {
                        PreviewItem.SignalNewDataAvailable();
                    }
                }
            }
            else if (raisedEvent.Equals(CFlightDataController.FlightLogChangedEvent) ||
                     raisedEvent.Equals(CFlightDataController.FlightSpecificationChangedEvent))
            {
                // Only signals; the request itself is started by RefreshPreview.
                if (ShouldRestartPdfGeneration)
                {
                    PreviewItem.SignalNewDataAvailable();
                }
            }

            return true;
        }

        #region Private helper properties

        public string RiskAssessmentPdfPath => m_FlightDataController.RiskAssessmentPdfPath;

        /// <summary>
        /// A blank controller PDF path also counts as no data, so availability needs an existing
        /// path.
        /// </summary>
        private bool IsDataAvailable
        {
            get
            {
                if (!EnableRiskAssessment())
                {
                    return false;
                }
                
                if ((m_FlightDataController.FlightLog == null))
                {
                    return false;
                }

                var flightSpec = m_FlightDataController.FlightSpec;
                if (flightSpec?.DepartureAirport == null)
                {
                    return false;
                }
                if (flightSpec?.DestinationAirport == null)
                {
                    return false;
                }

                if (string.IsNullOrWhiteSpace(m_FlightDataController.RiskAssessmentPdfPath))
                {
                    return false;
                }

                return true;
            }
        }

        /// <summary>
        /// Compares a fresh snapshot from GetPDFRequestData with the stored one through Equals.
        /// </summary>
        private bool ShouldRestartPdfGeneration => PDFRequestData == null || !PDFRequestData.Equals(GetPDFRequestData());

        #endregion

        #region Helper methods

        private PDFRequestData GetPDFRequestData()
        {
            var pdfrd = new PDFRequestData();
            pdfrd.Initialize(m_FlightDataController);
            return pdfrd;
        }

        #endregion
    }
}
