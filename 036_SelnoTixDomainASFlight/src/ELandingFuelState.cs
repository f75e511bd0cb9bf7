/*
 * Fuel state for the landing mode: FlightMode reports FlightProgressMode.Landing, and
 * GetInitialFuelMass returns the mass last assigned to LandingFuelMass, which is held in the
 * landingFuelMass field.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight
{
    public class ELandingFuelState : EFuelState
    {
        ASMass landingFuelMass;

        public ASMass LandingFuelMass
        {
            get
            {
                return landingFuelMass;
            }
            set
            {
                landingFuelMass = value;
            }
        }

        protected override FlightProgressMode getFlightMode()
        {
            return FlightProgressMode.Landing;
        }

        protected override ASMass getInitialFuelMass()
        {
            return LandingFuelMass;
        }
    }
}
