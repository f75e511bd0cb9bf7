/*
 * Holds an airport's time zone as text for standard and daylight saving time, plus a flag telling
 * whether daylight saving time applies.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AirportTimeZone : EntityBase
    {
        public string DaylightSavingTime { get; set; }

        public bool IsDaylightSavingTime { get; set; }

        public string StandardTime { get; set; }

        public string TimeZoneAbbreviation { get; set; }
    }
}
