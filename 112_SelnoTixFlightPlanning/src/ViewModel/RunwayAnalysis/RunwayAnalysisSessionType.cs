/*
 * Distinguishes runway analysis sessions by kind, with five values from Departure to DAlt.
 */
namespace SelnoTix.FlightPlanning.ViewModel.RunwayAnalysis
{

    public enum RunwayAnalysisSessionType
    {
        Departure,
        Destination,
        Alt1,
        Alt2,
        DAlt,
    }
}
