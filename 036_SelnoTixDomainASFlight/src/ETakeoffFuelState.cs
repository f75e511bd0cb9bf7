/*
 * Fuel state for the takeoff mode: FlightMode reports FlightProgressMode.Takeoff, and
 * GetInitialFuelMass returns the mass last assigned to TakeoffFuelMass, which is held in the
 * takeoffFuelMass field.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight
{
    public class ETakeoffFuelState : EFuelState
    {
        ASMass takeoffFuelMass;

        public ASMass TakeoffFuelMass
        {
            get
            {
                return takeoffFuelMass;
            }
            set
            {
                takeoffFuelMass = value;
            }
        }

        protected override FlightProgressMode getFlightMode()
        {
            return FlightProgressMode.Takeoff;
        }

        protected override ASMass getInitialFuelMass()
        {
            return TakeoffFuelMass;
        }
    }
}
