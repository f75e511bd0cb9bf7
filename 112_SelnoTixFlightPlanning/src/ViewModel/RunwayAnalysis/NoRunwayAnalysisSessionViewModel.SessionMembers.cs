/*
 * Stands in for a session without runway analysis: its overrides load, fetch and open nothing,
 * keep Close and Cancel clickable, and blank the status text.
 */
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.FlightPlanning.ViewModel.RunwayAnalysis
{
    /// <summary>
    /// Without runway analysis nothing is loaded, calculated or fetched, and nothing can be selected.
    /// </summary>
    public partial class NoRunwayAnalysisSessionViewModel
    {
        /// <summary>
        /// A get-only auto-property with no initializer reads false unless a constructor sets it.
        /// The same holds for the two flags below.
        /// </summary>
        public override bool CanSelectAnalysis { get; }

        public override bool ShouldShowAnalysis { get; }

        public override bool ShouldShowMetSettings { get; }

        public override bool CloseIsClickable => true;

        public override bool CancelIsClickable => true;

        protected override void preloadAirportData(IAirport airport)
        {
        }

        protected override void loadRunways(IAirport airport)
        {
        }

        protected override void loadConditions(IAirport airport)
        {
        }

        public override void OnOpen()
        {
        }

        public override void OnClose()
        {
        }

        public override void FetchReport()
        {
        }

        public override void SetSessionStatusText()
        {
            // Sets the text to empty instead of leaving it unchanged, so any earlier status text
            // is cleared.
            Text = "";
        }
    }
}
