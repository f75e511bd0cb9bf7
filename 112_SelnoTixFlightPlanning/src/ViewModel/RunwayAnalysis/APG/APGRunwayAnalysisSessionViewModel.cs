/*
 * Gives one APG runway analysis session per airport role (departure, destination, alternates,
 * takeoff alternate), showing a PDF report fetched from the controller instead of running a local
 * calculation. The report is fetched when the session is constructed (only for a flight already
 * uploaded to Crewbriefing), when it is opened, and whenever the parent calls FetchReport. All of
 * these go through FetchReportAndSetPdfAsync, which does nothing unless the web flag was set and
 * otherwise runs the fetch on a background task without waiting. A successful fetch stores the PDF
 * and shows the tab, a failure clears both, and either way the parent is told to recompute its
 * analysis tab.
 */
using System;
using System.Threading.Tasks;
using System.Windows;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using ASInterfaces.UserInterfaces;
using CErrorController;

namespace SelnoTix.FlightPlanning.ViewModel.RunwayAnalysis.APG
{
    public class APGRunwayAnalysisSessionViewModel : RunwayAnalysisSessionViewModel
    {
        /// <summary>
        /// Set once in the constructor; when false, every fetch path returns without contacting the
        /// controller.
        /// </summary>
        private bool enableApgRunwayAnalysisWeb = false;

        public APGRunwayAnalysisSessionViewModel(
            RunwayAnalysisViewModel parent, 
            RunwayAnalysisFlightPhase phase, 
            RunwayAnalysisSessionType sessionType, 
            bool enableApgRunwayAnalysisWeb) : base(parent, phase, sessionType)
        {
            this.enableApgRunwayAnalysisWeb = enableApgRunwayAnalysisWeb;
            // Same rule as SetSessionStatusText: empty text without an airport, otherwise the
            // "none" status.
            Text = (Airport == null) ? "" : sr_None;
            if (Parent.FlightDataController.FlightSpec.WasUploadedToCrewbriefing)
            {
                // Fire-and-forget: the constructor returns before the report arrives, so PdfOutput
                // and TabVisibility change later from a background thread.
                FetchReportAndSetPdfAsync();
            }
        }

        protected override void preloadAirportData(IAirport airport)
        {
            
        }

        /// <summary>
        /// Called by no APG path: the session loads no runways or weather locally.
        /// </summary>
        protected override void loadRunways(IAirport airport)
        {
        }

        protected override void loadConditions(IAirport airport)
        {
        }

        /// <summary>
        /// Opening the session fetches its airport's report.
        /// </summary>
        public override void OnOpen()
        {
            FetchReport();
        }

        /// <summary>
        /// The analysis was made in the provider's web page; there is nothing to pass to the flight.
        /// </summary>
        public override void OnClose()
        {
        }

        public override void SetSessionStatusText()
        {
            Text = (Airport == null) ? "" : sr_None;
        }

        /// <summary>
        /// Get-only auto-properties that this class never assigns, so this and the ones below keep
        /// their defaults: false for the flags and null for SelectedRunwayText.
        /// </summary>
        public override bool CloseIsClickable
        {
            get;

        }

        public override bool IsCalculating
        {
            // The calculating state lives on the controller, so it is shared with whatever else
            // reads controller.IsCalculating.
            get { return controller.IsCalculating; }
            set
            {
                controller.IsCalculating = value;
                RaisePropertyChanged(() => IsCalculating);
            }
        }

        public override bool CanSelectAnalysis { get; }

        public override bool ShouldShowAnalysis { get; }
        
        public override string SelectedRunwayText { get; }

        public override bool CancelIsClickable { get; }
        
        public override bool ShouldShowMetSettings { get; }

        public override void FetchReport()
        {
            FetchReportAndSetPdfAsync();
        }
        
        private void FetchReportAndSetPdfAsync()
        {
            if (!enableApgRunwayAnalysisWeb)
            {
                return;
            }
            // The task is neither awaited nor observed; FetchReportAndSetPdf catches its own
            // exceptions so none go unhandled on the task.
            Task task = new Task(FetchReportAndSetPdf);
            task.Start();
        }

        private void FetchReportAndSetPdf()
        {
            try
            {
                IUser user = Parent.FlightDataController.User;
                Guid gufi = Parent.FlightDataController.FlightSpec.Gufi;
                // An unmapped session type throws inside the try and so ends in the catch branch
                // like a failed download.
                var reportType = GetReportType(m_SessionType);
                PdfOutput = controller.FetchReport(user, gufi, reportType);
                // A null report leaves TabVisibility as it was; only a non-null PDF makes the tab
                // visible.
                if (PdfOutput != null)
                {
                    TabVisibility = Visibility.Visible;
                }
                // Called on both the success and failure paths so the parent re-evaluates its
                // analysis tab after every fetch.
                Parent.SetShowAnalysisTab();
            }
            catch (Exception e)
            {
                PdfOutput = null;
                TabVisibility = Visibility.Collapsed;
                Parent.SetShowAnalysisTab();
                string message = "Runway Analysis Reports cannot not be displayed properly.";
                r_Log.CriticalError(message, e);
                // The null-conditional chain lets the error message still be sent with a null id
                // if the parent or flight spec is missing.
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, message,
                    Parent?.FlightDataController?.FlightSpec?.UniqueId);
            }
        }

        /// <summary>
        /// One-to-one mapping from session type to report type, with DAlt becoming
        /// TakeoffAlternate; any other value throws ArgumentOutOfRangeException.
        /// </summary>
        private RunwayAnalysisReportType GetReportType(RunwayAnalysisSessionType sessionType)
        {
            switch (sessionType)
            {
                case RunwayAnalysisSessionType.Departure:
                    return RunwayAnalysisReportType.Departure;
                case RunwayAnalysisSessionType.Destination:
                    return RunwayAnalysisReportType.Destination;
                case RunwayAnalysisSessionType.Alt1:
                    return RunwayAnalysisReportType.Alternate1;
                case RunwayAnalysisSessionType.Alt2:
                    return RunwayAnalysisReportType.Alternate2;
                case RunwayAnalysisSessionType.DAlt:
                    return RunwayAnalysisReportType.TakeoffAlternate;
                default:
                    throw new ArgumentOutOfRangeException(nameof(sessionType), sessionType, null);
            }
        }
    }
}
