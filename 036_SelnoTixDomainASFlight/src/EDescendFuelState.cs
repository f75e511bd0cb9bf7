/*
 * Fuel state for the descend mode: FlightMode reports FlightProgressMode.Descend, and
 * GetInitialFuelMass returns the mass last assigned to DescendFuelMass, which is kept in the
 * descendFuelMass field.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight
{
    public class EDescendFuelState : EFuelState
    {
        ASMass descendFuelMass;

        public ASMass DescendFuelMass
        {
            get
            {
                return descendFuelMass;
            }
            set
            {
                descendFuelMass = value;
            }
        }

        protected override FlightProgressMode getFlightMode()
        {
            return FlightProgressMode.Descend;
        }

        protected override ASMass getInitialFuelMass()
        {
            return DescendFuelMass;
        }
    }
}
