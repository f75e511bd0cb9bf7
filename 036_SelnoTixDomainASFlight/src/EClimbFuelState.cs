/*
 * Fuel state for the climb mode: FlightMode reports FlightProgressMode.Climb, and
 * GetInitialFuelMass hands back whatever mass was last assigned to ClimbFuelMass, which is stored
 * in climbFuelWeigt.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight
{
    public class EClimbFuelState : EFuelState
    {
        ASMass climbFuelWeigt;

        public ASMass ClimbFuelMass
        {
            get
            {
                return climbFuelWeigt;
            }
            set
            {
                climbFuelWeigt = value;
            }
        }

        protected override FlightProgressMode getFlightMode()
        {
            return FlightProgressMode.Climb;
        }

        protected override ASMass getInitialFuelMass()
        {
            return ClimbFuelMass;
        }
    }
}
