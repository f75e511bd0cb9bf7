/*
 * Pairs a FlightProgressMode with an IEFuelState.
 */
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFlightProgress
    {
        FlightProgressMode FlightMode { get; set; } 
        IEFuelState FuelState { get; set; }
    }
}
