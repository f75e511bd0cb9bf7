/*
 * One runway's display override: a designator string and whether to hide it.
 */
namespace SelnoTix.Configuration.Contracts.AirportWatch.UiSettings
{
    public class RunwayDisplayState
    {
        public string Designator { get; set; }
        public bool Hide { get; set; }
    }
}
