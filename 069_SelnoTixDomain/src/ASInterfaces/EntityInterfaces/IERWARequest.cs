/*
 * Input for an RWA call. It holds the requesting user, flight specification and times, and a
 * provider type. It gives weather for takeoff, landing and the alternates, and the flight phases
 * to cover. It supplies takeoff and landing weights with their limits, fuel figures, and a flag
 * for the last client call.
 */
using SelnoTix.Utility.ASUnits.ASMass;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IERWARequest
    {
        IUser User { get; set; }
        IEFlightSpecification FlightSpec { get; set; }
        IFlightTimes FlightTimes { get; set; }
        string ProviderType { get; set; }
        IEAirportMetCondition TakeOffWX { get; set; }
        IEAirportMetCondition LandingWX { get; set; }
        IEAirportMetCondition Alt1WX { get; set; }
        IEAirportMetCondition Alt2WX { get; set; }
        IEAirportMetCondition DAltWX { get; set; }
        RunwayAnalysisFlightPhase FlightPhases { get; set; }
        ASMass TakeOffWeight { get; set; }
        ASMass LandingWeight { get; set; }
        ASMass TakeOffWeightLimit { get; set; }
        ASMass LandingWeightLimit { get; set; }
        IERWAFuel Fuel { get; set; }
        bool LastClientCallAfterPooling { get; set; }
    }
}
