/*
 * Fuel state for the cruise mode: FlightMode reports FlightProgressMode.Cruise, and
 * GetInitialFuelMass returns the mass last assigned to CruiseFuelMass, which is held in the
 * cruiseFuelMass field.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight
{
    public class ECruiseFuelState : EFuelState
    {
        ASMass cruiseFuelMass;

        public ASMass CruiseFuelMass
        {
            get
            {
                return cruiseFuelMass;
            }
            set
            {
                cruiseFuelMass = value;
            }
        }

        protected override FlightProgressMode getFlightMode()
        {
            return FlightProgressMode.Cruise;
        }

        protected override ASMass getInitialFuelMass()
        {
            return CruiseFuelMass;
        }
    }
}
