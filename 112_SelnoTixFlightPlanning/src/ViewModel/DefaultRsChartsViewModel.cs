/*
 * Shows a route-study charts PDF in a preview viewer and regenerates it through the flight data
 * controller when flight data changes. The constructor subscribes to three controller events and
 * to PDF generation failures. Update reacts to them, RefreshPreview starts generation, and the
 * path-changed event publishes the finished path to the viewer through a binding on
 * RsChartsPdfPath. Two flags under m_PDFLock make sure only one generation runs at a time and that
 * a refresh arriving mid-run causes exactly one follow-up run.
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
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.Windows;
using System.Windows.Data;

namespace SelnoTix.FlightPlanning.ViewModel
{
    /// <summary>
    /// Default RouteStudy chart viewmodel for phases that have no controller so far: route, load required, ground/route RF etc.
    /// </summary>
    public class DefaultRsChartsViewModel : ASViewModelBase, IObserver, IGuideEnabledViewModel, IPreviewEnabledViewModel
    {
        //Controller and central data object
        protected readonly CFlightDataController m_FlightDataController;
        /// <summary>
        /// Yields null when the controller reference is null.
        /// </summary>
        public IEFlightSpecification FlightSpec => m_FlightDataController?.FlightSpec;


        protected ASPreviewItem m_PreviewItem;
        public ASPreviewItem PreviewItem
        {
            // Created on first read and cached; Header is copied from m_Header at that moment, so
            // the constructor assigns m_Header before any access to PreviewItem.
            get => m_PreviewItem ?? (m_PreviewItem = new ASPreviewItem
            {
                Header = m_Header,
                GenerateUIElement = CreatePreviewContent,
                RefreshContent = RefreshPreview
            });
        }

        /// <summary>
        /// Set while a generation run is in progress.
        /// </summary>
        protected bool m_IsGeneratingPdf;
        /// <summary>
        /// Records that a refresh arrived during a run, so one more run starts when the
        /// path-changed event comes back.
        /// </summary>
        protected bool m_ShouldRestartPdfGeneration;
        protected readonly object m_PDFLock = new object();

        /// <summary>
        /// Placeholders until the constructor sets them; m_PropertyPath is the property the
        /// viewer's PDF path binds to.
        /// </summary>
        protected string m_PropertyPath = "???";
        protected string m_Header = "???";

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="flightDataController">Controller that reads/accepts data for this viewmodel.</param>
        public DefaultRsChartsViewModel(CFlightDataController flightDataController)
        {
            m_FlightDataController = flightDataController;

            m_PropertyPath = nameof(RsChartsPdfPath);
            m_Header = "Charts";

            //Subscribe: PDF gets displayed if and if available, and triggers rebuilds of diagramms.
            m_FlightDataController.Subscribe(this, CFlightDataController.RsChartsPDFPathChanged);
            m_FlightDataController.Subscribe(this, CFlightDataController.FlightLogChangedEvent);
            m_FlightDataController.Subscribe(this, CFlightDataController.FlightSpecificationChangedEvent);
            // Generation failures are routed to HandleGenerationException.
            m_FlightDataController.RegisterForExceptionNotification<ASFlightDataControllerPDFException>(HandleGenerationException);

            if (IsDataAvailable && PreviewItem != null)
            {
                PreviewItem.SignalNewDataAvailable();
            }
        }

        /// <summary>
        /// Clears both flags, so the next RefreshPreview starts a fresh run instead of only
        /// queueing a restart.
        /// </summary>
        public void HandleGenerationException(ASException ex)
        {
            PreviewItem.SignalDataNotAvailable();
            m_IsGeneratingPdf = false;
            m_ShouldRestartPdfGeneration = false;
        }

        public UIElement CreatePreviewContent()
        {
            // DataContext is this view model, so the binding below resolves m_PropertyPath against
            // RsChartsPdfPath.
            var newElement = new Viewer(FlightSpec.User, m_Header)
            {
                DataContext = this,
                PDFSaveFileName = FlightSpec.CreateDefaultFilename()
            };

            var bind = new Binding
            {
                Path = new PropertyPath(m_PropertyPath)
            };

            newElement.SetBinding(Viewer.PDFFilePathProperty, bind);

            return newElement;
        }

        public void RefreshPDFSaveFileName(string fileName)
		{
			try
			{
				// Recovers the viewer by casting the target of the GenerateUIElement delegate back
				// to this type and reading its preview item's UIElement; any exception from a null
				// element or failed cast is swallowed and the name is left unchanged.
				var viewer = (((DefaultRsChartsViewModel)this.PreviewItem.GenerateUIElement.Target).PreviewItem.UIElement as Viewer);
                viewer.PDFSaveFileName = fileName;
            }
            catch (Exception)
			{
				// nothing to do
			}
		}

        public void RefreshPreview()
        {
            // Check and set happen under one lock. For example, refresh A starts a run, then
            // refreshes B and C during that run only set the restart flag, so exactly one extra
            // run follows.
            lock (m_PDFLock)
            {
                if (IsDataAvailable)
                {
                    if (m_IsGeneratingPdf)
                    {
                        m_ShouldRestartPdfGeneration = true;
                    }
                    else
                    {
                        m_IsGeneratingPdf = true;
                        m_FlightDataController.StartRsChartsGeneration();

                    }
                }
            }
        }

        //IObserver implementations
        public bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
        {
            // With no data, clears the in-progress flag and marks the preview empty before calling
            // RefreshPreview, which acts only when data is available.
            if (!IsDataAvailable)
            {
                m_IsGeneratingPdf = false;

                PreviewItem.SignalDataNotAvailable();

                RefreshPreview();
            }
            else if (raisedEvent.Equals(CFlightDataController.RsChartsPDFPathChanged))
            {
                lock (m_PDFLock)
                {
                    // A refresh requested mid-run starts a new run instead of publishing this
                    // path, so the viewer shows only the output of the latest run.
                    if (m_ShouldRestartPdfGeneration)
                    {
                        m_ShouldRestartPdfGeneration = false;
                        m_IsGeneratingPdf = true;
                        m_FlightDataController.StartRsChartsGeneration();

                    }
                    else
                    {
                        m_IsGeneratingPdf = false;
                        // The binding re-reads RsChartsPdfPath, which comes straight from the
                        // controller.
                        RaisePropertyChanged(() => RsChartsPdfPath);

                    }
                }
            }
            else if (raisedEvent.Equals(CFlightDataController.FlightLogChangedEvent) ||
                    raisedEvent.Equals(CFlightDataController.FlightSpecificationChangedEvent))
            {
                // Log or specification changes only mark the preview as having new data;
                // generation itself starts in RefreshPreview, wired as the item's RefreshContent.
                PreviewItem.SignalNewDataAvailable();
            }

            return true;
        }
        public void OnExceptionoccurred(ASException ex)
        {
            throw new NotSupportedException();
        }
        //IGuideEnabledViewmodel implementations
        public bool CanAcceptGuideChange(GuideItemChange guideChange) => throw new NotSupportedException();
        public ValidationState GetValidationState() => throw new NotSupportedException();
        public void SelectedGuideItemChanged(GuideItemTypes selectedGuideType) => throw new NotSupportedException();

        //Properties
        public string RsChartsPdfPath => m_FlightDataController.RsChartsPDFPath;

        /// <summary>
        /// Read by the constructor, RefreshPreview and Update; a false value sends every Update
        /// into the no-data branch.
        /// </summary>
        private bool IsDataAvailable => false;




    }
}
