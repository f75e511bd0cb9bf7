/*
 * Marks a runway usable for both takeoff and landing. It adds nothing to the base runway, but its
 * constructor requires an EAirport.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Entity;

namespace SelnoTix.Domain.ASRWAnalysis.Entity.Runway_Types
{
    public class ETakeoffLandingRunway : EAnalysisEnabledRunway
    {
        public ETakeoffLandingRunway(IPoint point, EAirport airport, double bearing, double length)
            : base(point, airport, bearing, length)
        {
        }
    }
}
