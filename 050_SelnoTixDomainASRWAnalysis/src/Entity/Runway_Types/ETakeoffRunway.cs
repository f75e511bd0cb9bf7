/*
 * Marks a runway usable for takeoff. It adds nothing to the base runway, but its constructor
 * requires an EAirport rather than any IAirport.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Entity;

namespace SelnoTix.Domain.ASRWAnalysis.Entity.Runway_Types
{
    public class ETakeoffRunway : EAnalysisEnabledRunway
    {
        public ETakeoffRunway(IPoint point, EAirport airport, double bearing, double length)
            : base(point, airport, bearing, length)
        {
        }
    }
}
