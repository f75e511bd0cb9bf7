/*
 * Adapts the runway analysis view model to APG: it creates APG sessions that carry the same web
 * flag, reads licensing from the user license and from the provider, and routes single-point
 * analysis either to the APG web page or to the local single-point window. Opening the web page
 * sends a notification through the default messenger with a callback. When that callback reports
 * any result other than Cancel, every existing session is asked to fetch its report again. Updates
 * to the flight specification are ignored.
 */
using System;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.FlightPlanningViewBaseClasses.Messages;
using GalaSoft.MvvmLight.Messaging;

namespace SelnoTix.FlightPlanning.ViewModel.RunwayAnalysis.APG
{
    public class APGRunwayAnalysisViewModel : RunwayAnalysisViewModel
    {
        private bool enableApgRunwayAnalysisWeb = false;

        public APGRunwayAnalysisViewModel(CFlightDataController parent, bool enableApgRunwayAnalysisWeb) : base(parent)
        {
            // Upload to Crewbriefing is allowed from the start in APG mode.
            RWAUploadToCBAllowed = true;
            this.enableApgRunwayAnalysisWeb = enableApgRunwayAnalysisWeb;
        }

        protected override RunwayAnalysisSessionViewModel CreateRunwayAnalysisSessionViewModel(
            RunwayAnalysisViewModel runwayAnalysisViewModel,
            RunwayAnalysisFlightPhase phase, 
            RunwayAnalysisSessionType sessionType)
        {
            // Passing the flag down makes each session's report fetching follow the same switch as
            // this view model.
            return new APGRunwayAnalysisSessionViewModel(runwayAnalysisViewModel, phase, sessionType, enableApgRunwayAnalysisWeb);
        }

        /// <summary>
        /// Licensed only when the user license and its module list both exist and the APG runway
        /// analysis module is set; a null license or an exception gives false.
        /// </summary>
        protected override bool rwaModuleIsLicensed(CFlightDataController parent)
        {
            try
            {
                IUserLicense x =
                    ASConfiguration.EApplication.GenericInstance.GetUserLicenseManager()
                        .GetUserLicense(parent.User, true);
                if ((x != null) && (x.LicensedModules != null))
                {
                    return x.LicensedModules.APGRunwayAnalysis;
                }
            }
            catch (Exception ex)
            {
                s_Log.FatalErrorFormat("An exception occurred while checking RWA license data. '{0}'", ex.Message);
            }
            return false;
        }

        protected override bool accountIsLicensedByProvider
        {
            get
            {
                try
                {
                    // Caches the provider answer in a nullable field: the first successful read
                    // queries the manager and later reads reuse it. If the query throws, nothing
                    // is stored, so the next read tries again.
                    if (!m_AccountIsLicensedByProvider.HasValue)
                    {
                        m_AccountIsLicensedByProvider = m_RWAnalysisManager.IsAccountLicensedByProvider;
                    }
                    return m_AccountIsLicensedByProvider.GetValueOrDefault();
                }
                catch
                {
                    s_Log.Debug("An error occurred while verifying APG license.");
                }

                return false;
            }
        }

        /// <summary>
        /// Specification changes are not passed to the APG sessions.
        /// </summary>
        public override void Update(IEFlightSpecification specification)
        {
        }

        public void DoSinglePointRunwayAnalysis()
        {
            // The flag selects the path: the web page when set, the single-point window otherwise.
            if (enableApgRunwayAnalysisWeb)
            {
                OpenRunwayAnalysisWeb();
            }
            else
            {
                SinglePointWindowVisible = true;
            }
        }

        public bool CanExecuteRWASinglePoint
        {
            get
            {
                // Requires runway analysis to be enabled plus both departure and destination
                // airports; alternates are not needed.
                if (!RunwayAnalysisEnabled)
                {
                    return false;
                }
                EFlightSpecification spec = FlightDataController.FlightSpec;
                if ((spec.DepartureAirport != null) && (spec.DestinationAirport != null))
                {
                    return true;
                }
                return false;
            }
        }

        private void OpenRunwayAnalysisWeb()
        {
            // The empty notification string and the callback travel with the message; the callback
            // runs only when a recipient executes the action with its result.
            var notification =
                new NotificationMessageAction<OpenRunwayAnalysisWebMessage>(
                    this, 
                    "", 
                    HandleOpenRunwayAnalysisWebCallback);

            Messenger.Default.Send(notification);
        }

        private void HandleOpenRunwayAnalysisWebCallback(OpenRunwayAnalysisWebMessage message)
        {
            try
            {
                // Cancel leaves existing reports untouched; any other result refetches all of
                // them.
                if (message.Result.Equals(MessageResult.Cancel))
                {
                    return;
                }
                FetchAllReports();
            }
            catch (Exception e)
            {
                throw e;
            }
        }

        /// <summary>
        /// Sessions that do not exist are skipped. For APG sessions each FetchReport starts its own
        /// unawaited task, so the five fetches can run at the same time and this method returns
        /// before any finishes.
        /// </summary>
        private void FetchAllReports()
        {
            if (DepAnalysis != null)
            {
                DepAnalysis.FetchReport();
            }

            if (DestAnalysis != null)
            {
                DestAnalysis.FetchReport();
            }

            if (Alt1Analysis != null)
            {
                Alt1Analysis.FetchReport();
            }

            if (Alt2Analysis != null)
            {
                Alt2Analysis.FetchReport();
            }

            if (DaltAnalysis != null)
            {
                DaltAnalysis.FetchReport();
            }

        }
    }
}
