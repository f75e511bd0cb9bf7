/*
 * Struct of string fields giving an airport's function, its name and its ICAO and IATA codes.
 */
namespace SelnoTix.Domain.BelvaTo
{
    public struct AirportIdentificationTypeData
    {
        public string AirportFunction;
        public string AirportName;
        public string ICAOCode;
        public string IATACode;
    }
}
