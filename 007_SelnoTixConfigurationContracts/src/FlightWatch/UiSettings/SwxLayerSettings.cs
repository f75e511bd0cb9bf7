/*
 * Each SWX layer stores a generating centre and a flight level; an unset enum defaults to its
 * first member, London or High.
 */
namespace SelnoTix.Configuration.Contracts.FlightWatch.UiSettings
{
    public enum SwxProvider
    {
        London,
        Washington
    }

    public enum SwxFlightLevel 
    {
        High,
        Medium
    }

    public class SwxLayerSettings
    {
        public SwxProvider GeneratingCentre { get; set; }
        public SwxFlightLevel FlightLevel { get; set; }
    }
}
