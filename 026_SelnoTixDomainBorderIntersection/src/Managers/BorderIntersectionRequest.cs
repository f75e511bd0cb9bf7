/*
 * Carries what the border intersection service is sent: the PPS identity, the converted flight
 * specification, flags for country-border and all-FIR calculation, and a chosen set of FIR
 * airspaces.
 */
using SelnoTix.Foundation.ASWebServices.Interfaces;
using System.Collections.Generic;

namespace SelnoTix.Domain.BorderIntersection.Managers
{
    public class BorderIntersectionRequest : IBorderIntersectionRequest
    {
        public string PPSName { get; set; }
        
        public string PPSUserName { get; set; }
        
        public IFlightSpecification FlightSpecification { get; set; }
        
        public bool CalculateCountryBorderIntersections { get; set; }
        
        public bool CalculateAllFIRIntersections { get; set; }
        
        public IEnumerable<IAirspace> FirsToCalculateIntersections { get; set; }
    }
}
