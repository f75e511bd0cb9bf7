/*
 * Links a tail string to an icon string; nothing prevents two mappings for the same tail.
 */
namespace SelnoTix.Configuration.Contracts.FlightWatch.UiSettings
{
    public class AircraftTailIconMapping
    {
        public string Tail { get; set; }
        public string Icon { get; set; }
    }
}
