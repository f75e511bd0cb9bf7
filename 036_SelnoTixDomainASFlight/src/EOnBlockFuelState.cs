/*
 * Fuel state for the on-block mode: FlightMode reports FlightProgressMode.OnBlock, and
 * GetInitialFuelMass returns the mass last assigned to OnBlockFuelMass, which is held in the
 * onBlockFuelMass field.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight
{
    public class EOnBlockFuelState : EFuelState
    {
        ASMass onBlockFuelMass;

        public ASMass OnBlockFuelMass
        {
            get
            {
                return onBlockFuelMass;
            }
            set
            {
                onBlockFuelMass = value;
            }
        }

        protected override FlightProgressMode getFlightMode()
        {
            return FlightProgressMode.OnBlock;
        }

        protected override ASMass getInitialFuelMass()
        {
            return OnBlockFuelMass;
        }
    }
}
