/*
 * Base for fuel states: FlightMode and GetInitialFuelMass forward to abstract hooks that each
 * subclass overrides with its own mode and stored mass, while FlightTime is a plain settable
 * value.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using System;

namespace SelnoTix.Domain.ASFlight
{
    public abstract class EFuelState : 
        IEFuelState
    {
        protected abstract FlightProgressMode getFlightMode();
        protected abstract ASMass getInitialFuelMass();

        public FlightProgressMode FlightMode
        {
            get { return getFlightMode(); }
        }

        public ASMass GetInitialFuelMass()
        {
            return getInitialFuelMass();
        }

        public TimeSpan FlightTime { get; set; }
 }
}
