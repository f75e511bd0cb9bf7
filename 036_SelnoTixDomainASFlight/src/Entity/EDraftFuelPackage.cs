/*
 * Computes phase-by-phase fuel for a draft package built with both EFuelPackage flags off. Ramp,
 * takeoff and on-block figures derive from TotalFuel, TaxiFuel and TripFuel. In-flight and landing
 * figures come from the fuel mass at each event's entry. A hook returning false leaves nextFuel as
 * passed in. A landing fuel assigned through LandingFuel replaces the computed one.
 */
using SelnoTix.Domain.ASFlight.Entity.FlightEvent;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight.Entity
{
    public class EDraftFuelPackage : EFuelPackage
    {
        /// <summary>
        /// Starts null, so LandingFuel computes on demand until a caller assigns a value.
        /// </summary>
        private ASMass m_CalculatedLandingFuel;

        public EDraftFuelPackage():
        base(false, false)
        {
        }
        public ASMass LandingFuel 
        {
            set 
            { 
                if(m_CalculatedLandingFuel == null || m_CalculatedLandingFuel != value)
                {
                    m_CalculatedLandingFuel = value;
                }
            }
            get
            {
                // With no stored value, falls back on every read to the base class's parameterless
                // calculateLandingFuel.
                if (m_CalculatedLandingFuel == null)
                {
                    return calculateLandingFuel();
                }
                else
                {
                    return m_CalculatedLandingFuel;
                }
            }
        } 

        protected override bool calculateRampFuel(EFlightEvent rampEvent, ref ASMass nextFuel)
        {           
            if (rampEvent != null && rampEvent.EntryFuelState != null)
            {
                ASMass fuel = rampEvent.EntryFuelState.GetInitialFuelMass();
                // The step fails when the ramp event has no fuel or its fuel differs from
                // TotalFuel once both are in pounds.
                if(fuel == null || fuel.In<Pound>() != this.TotalFuel.In<Pound>())
                {
                    return false;
                }
            }
            nextFuel = TotalFuel;
            return true;
        } 

        protected override bool calculateTakeoffFuel(EFlightEvent takeoffEvent, ref ASMass nextFuel)
        {
             if (takeoffEvent != null && takeoffEvent.EntryFuelState != null)
             {
                 takeoffEvent.EntryFuelState.GetInitialFuelMass();
             }
             // Takeoff fuel is total less taxi: 18,000 lb total with 250 lb taxi gives 17,750 lb.
             nextFuel = TotalFuel - TaxiFuel;
            return true;
        }

        protected override bool calculateInflightFuel(EFlightEvent inFlightEvent, ref ASMass nextFuel)
        {
            if (inFlightEvent != null && inFlightEvent.EntryFuelState != null)
            {
                ASMass fuel = inFlightEvent.EntryFuelState.GetInitialFuelMass();
                if (fuel != null)
                {
                        nextFuel = fuel;

                        return true;
                }
            }
            return false;
        }

        protected override bool calculateLandingFuel(EFlightEvent landingEvent, ref ASMass nextFuel)
        {
            if (landingEvent != null && landingEvent.EntryFuelState != null)
            {
                // Landing fuel is taken as reported at the event's entry; a missing event, state
                // or mass yields false.
                ASMass fuel = landingEvent.EntryFuelState.GetInitialFuelMass();
                if (fuel != null)
                {
                     nextFuel = fuel;

                     return true;
                }
            }
            return false;
        }

        protected override bool calculateOnBlockFuel(EFlightEvent onBlockEvent, ref ASMass nextFuel)
        {
            // On-block fuel is total less trip less taxi, e.g. 18,000 − 14,000 − 250 = 3,750 lb.
            ASMass result = this.TotalFuel - this.TripFuel - this.TaxiFuel;
            if (onBlockEvent != null && onBlockEvent.EntryFuelState != null)
            {
                onBlockEvent.EntryFuelState.GetInitialFuelMass();
            }
            nextFuel = result;

            return true;
        }
    }
}
