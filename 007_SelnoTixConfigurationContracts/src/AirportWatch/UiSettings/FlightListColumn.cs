/*
 * Pairs a property name with display text; the FlightWatch column class of the same name has
 * different fields.
 */
namespace SelnoTix.Configuration.Contracts.AirportWatch.UiSettings
{
    public class FlightListColumn
    {
        public string Property { get; set; }
        public string Display { get; set; }
    }
}
