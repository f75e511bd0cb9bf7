/*
 * Holds one radio frequency of an airport: its callsign, the numeric value, its FrequencyType and
 * the FrequencyUnit in which the number is read.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AirportFrequency : EntityBase
    {
        public string Callsign { get; set; }

        public double Frequency { get; set; }
        
        public FrequencyType Type { get; set; }

        public FrequencyUnit Unit { get; set; }
    }
}
