/*
 * Runway analysis view model for when the module is off. Both license checks report false, and
 * initialize and update do nothing. The base class's factory method gets
 * NoRunwayAnalysisSessionViewModel sessions from here.
 */
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.FlightPlanning.ViewModel.RunwayAnalysis
{
    public class NoRunwayAnalysisViewModel : RunwayAnalysisViewModel
    {
        public NoRunwayAnalysisViewModel(CFlightDataController parent) : base(parent)
        {
            // RWAUploadToCBAllowed stays true even though both license checks return false.
            RWAUploadToCBAllowed = true;
        }

        protected override RunwayAnalysisSessionViewModel CreateRunwayAnalysisSessionViewModel(RunwayAnalysisViewModel runwayAnalysisViewModel, RunwayAnalysisFlightPhase phase, RunwayAnalysisSessionType sessionType)
        {
            return new NoRunwayAnalysisSessionViewModel(runwayAnalysisViewModel, phase, sessionType);
        }

        /// <summary>
        /// Answers false whatever the controller holds, so the parent argument is never read.
        /// </summary>
        protected override bool rwaModuleIsLicensed(CFlightDataController parent)
        {
            return false;
        }

        public override void InitializeRunwayAnalysisViewModel()
        {
        }

        protected override bool accountIsLicensedByProvider
        {
            get
            {
                return false;
            }
        }

        public override void Update(IEFlightSpecification specification)
        {
        }
    }
}
