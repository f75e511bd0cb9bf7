/*
 * Holds one airport information or restriction entry, with its text and contact numbers; Frequency
 * is nullable, so an entry may carry no frequency.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AirportInformation : EntityBase
    {
        public AirportInfoCategory Category { get; set; }

        public string Fax { get; set; }

        public double? Frequency { get; set; }

        public string InfoText { get; set; }

        public string Phone { get; set; }
    }
}
