/*
 * Supplies the fuel figure for each flight phase by overriding the per-event hooks of
 * EFuelPackage, which also supplies TotalFuel, TaxiFuel and TripFuel. Ramp, takeoff and on-block
 * figures are worked out from those totals. In-flight and landing figures are read from the fuel
 * state each event carries at entry. Each hook writes nextFuel and returns true on success; when
 * it returns false, nextFuel keeps the value passed in. A caller can pin LandingFuel, and reads
 * then return the pinned value instead of the computed one.
 */
using System;
using SelnoTix.Domain.ASFlight.Entity.FlightEvent;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight.Entity
{
    public class ECalculatedFuelPackage : EFuelPackage
    {
        private ASMass m_CalculatedLandingFuel;

        /// <summary>
        /// Both flags go straight to EFuelPackage; the landing value starts unset, so LandingFuel
        /// is computed on demand.
        /// </summary>
        public ECalculatedFuelPackage(Boolean alt2InfoOnly, Boolean useNonJarRules) :
        base(alt2InfoOnly, useNonJarRules)
        {
            m_CalculatedLandingFuel = null;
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
                // Until a value is assigned, every read recomputes through the parameterless
                // calculateLandingFuel inherited from the base class.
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

        protected override Boolean calculateRampFuel(EFlightEvent rampEvent, ref ASMass nextFuel)
        {           
            if (rampEvent != null && rampEvent.EntryFuelState != null)
            {
                ASMass fuel = rampEvent.EntryFuelState.GetInitialFuelMass();
                // The two amounts are compared in pounds. A ramp event reporting 19,500 lb against
                // a TotalFuel of 20,000 lb fails the step, and so does an event with no mass. An
                // event with no fuel state is accepted.
                if(fuel == null || fuel.In<Pound>() != this.TotalFuel.In<Pound>())
                {
                    return false;
                }
            }
            nextFuel = TotalFuel;
            return true;
        } 

        protected override Boolean calculateTakeoffFuel(EFlightEvent takeoffEvent, ref ASMass nextFuel)
        {
             if (takeoffEvent != null && takeoffEvent.EntryFuelState != null)
             {
                 takeoffEvent.EntryFuelState.GetInitialFuelMass();
             }
             // This step always succeeds: takeoff fuel is total less taxi, e.g. 20,000 − 300 =
             // 19,700 lb.
             nextFuel = TotalFuel - TaxiFuel;
            return true;
        }

        protected override Boolean calculateInflightFuel(EFlightEvent inFlightEvent, ref ASMass nextFuel)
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
            // Reached when there is no event, no fuel state or no mass.
            return false;
        }

        protected override Boolean calculateLandingFuel(EFlightEvent landingEvent, ref ASMass nextFuel)
        {
            if (landingEvent != null && landingEvent.EntryFuelState != null)
            {
                ASMass fuel = landingEvent.EntryFuelState.GetInitialFuelMass();
                if (fuel != null)
                {
                     nextFuel = fuel;

                     return true;
                }
            }
            return false;
        }

        protected override Boolean calculateOnBlockFuel(EFlightEvent onBlockEvent, ref ASMass nextFuel)
        {
            // Fuel at block-on is total less trip less taxi, e.g. 20,000 − 15,000 − 300 = 4,700
            // lb, and the step always returns true.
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
