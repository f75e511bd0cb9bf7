/*
 * Fuel state for the ramp mode: FlightMode reports FlightProgressMode.Ramp, and GetInitialFuelMass
 * returns the mass last assigned to RampFuelMass, which is held in the rampFuelMass field.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight
{
    public class ERampFuelState : EFuelState
    {
        ASMass rampFuelMass;

        public ASMass RampFuelMass
        {
            get
            {
                return rampFuelMass;
            }
            set
            {
                rampFuelMass = value;
            }
        }

        protected override FlightProgressMode getFlightMode()
        {
            return FlightProgressMode.Ramp;
        }

        protected override ASMass getInitialFuelMass()
        {
            return RampFuelMass;
        }
    }
}
