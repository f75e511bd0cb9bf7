/*
 * Plain value holder for an aircraft's registration, identifier and ICAO type string.
 */
namespace SelnoTix.Domain.BelvaTo
{
    public struct AircraftTypeData
    {
        public string AircraftRegistration;
        public string AircraftIdentifier;
        public string AircraftICAOType;
    }
}
