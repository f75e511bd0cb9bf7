/*
 * Bundles the inputs of one runway-analysis call: the user, flight specification and times,
 * provider type, weather for each airport role, the requested phases, weights and their limits,
 * and fuel. EGarneRixRunwayAnalysisGenerator reads FlightPhases to pick a path, and it needs
 * FlightSpec with its departure or destination airport set before it passes the request on.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASRWAnalysis.Adapter
{
    public class ERWARequest : IERWARequest
    {
        public IUser User { get; set; }

        public IEFlightSpecification FlightSpec { get; set; }

        public IFlightTimes FlightTimes { get; set; }

        public string ProviderType { get; set; }

        public IEAirportMetCondition TakeOffWX { get; set; }

        public IEAirportMetCondition LandingWX { get; set; }

        public IEAirportMetCondition Alt1WX { get; set; }

        public IEAirportMetCondition Alt2WX { get; set; }

        public IEAirportMetCondition DAltWX { get; set; }

        public RunwayAnalysisFlightPhase FlightPhases { get; set; }

        public ASMass TakeOffWeight { get; set; }

        public ASMass LandingWeight { get; set; }

        public ASMass TakeOffWeightLimit { get; set; }

        public ASMass LandingWeightLimit { get; set; }

        public IERWAFuel Fuel { get; set; }

        public bool LastClientCallAfterPooling { get; set; }
    }
}
