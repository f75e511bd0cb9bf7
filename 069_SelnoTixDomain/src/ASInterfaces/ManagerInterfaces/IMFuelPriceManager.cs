/*
 * Reads the fuel prices that apply to a flight specification, and recalculates them for that
 * specification.
 */
using SelnoTix.Domain.ASFlight.Entity.FuelPrice;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System.Collections.Generic;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMFuelPriceManager : IUserSpecificManager
    {
        IEnumerable<IEFuelPrice> GetFuelPrices(IEFlightSpecification iFlightSpec);
        
        void Recalculate(IEFlightSpecification iFlightSpec);
    }
}
