/*
 * Five Mode S capability flags. ModeSCapable is stored apart from the other four, and nothing here
 * keeps them consistent.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class ModeSCapabilities : EntityBase
    {
        public bool AircraftIdentification { get; set; }
        public bool EnhancedSurveillance { get; set; }
        public bool ExtendedSquitterADSB { get; set; }
        public bool ModeSCapable { get; set; }
        public bool PreassureAltitude { get; set; }
    }
}
