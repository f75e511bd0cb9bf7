/*
 * Session view model for the case where runway analysis is not available. It reuses the base
 * session but hides the flap-settings expander and the mass settings. Its runway text stays null
 * because nothing assigns it.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.UIInfrastructure.ViewModels;
using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.ViewModel.RunwayAnalysis
{
    public partial class NoRunwayAnalysisSessionViewModel : RunwayAnalysisSessionViewModel
    {
        public NoRunwayAnalysisSessionViewModel(
                RunwayAnalysisViewModel parent, RunwayAnalysisFlightPhase phase, RunwayAnalysisSessionType sessionType) : base(parent, phase, sessionType)
        {
            FlapSettingsExpanderIsVisible = false;
            ShouldShowMassSettings = false;
        }

        public override bool IsCalculating { get; set; }

        public override string SelectedRunwayText { get; }
    }
}
