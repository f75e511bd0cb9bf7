/*
 * Extends the default suitability contract, so an exception carries the same aerodrome list plus
 * an airport and a runway Guid.
 */
using System;

namespace SelnoTix.Configuration.Contracts.Airport.Suitability
{
    public class SuitabilityRunwayExceptionContract
        : SuitabilityDefaultContract
    {
        public Guid AirportId { get; set; }
        public Guid RunwayId { get; set; }
    }
}
