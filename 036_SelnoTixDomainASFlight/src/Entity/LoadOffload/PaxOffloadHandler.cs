/*
 * Removes passengers from a flight specification until the zero fuel, ramp, takeoff and landing
 * masses are within the aircraft type's limits, or no passengers remain. TryToOffload_PAX checks
 * the preconditions and then runs four stages in that order, each passing its flight log on to the
 * next. A stage that offloads sets the log to null, and the next stage rebuilds it through
 * IFlightCalculatorAdapter from the changed specification. OffLoadingPax sizes each cut and
 * rewrites the spec's passenger compartments in place, so the caller's specification is changed.
 */
using System;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight.Entity.LoadOffload
{
    public class PaxOffloadHandler
    {
        private IFlightCalculatorAdapter FlightCalculatorAdapter { get; }

        public PaxOffloadHandler(IFlightCalculatorAdapter flightCalculatorAdapter)
        {
            FlightCalculatorAdapter = flightCalculatorAdapter;
        }

        /// <summary>
        /// Returns the input log unchanged when offloading is not allowed or the compartments use
        /// the PaxCompartments load type, and null when there are no passengers. Otherwise it
        /// returns the log from the last stage.
        /// </summary>
        public EFlightLog TryToOffload_PAX(EFlightSpecification flightSpec, EFlightRoute flightRoute, EFlightCalculationType flightCalculationType, EFlightLog flightlog)
        {
            if (!flightSpec.AllowPaxOffLoad)
            {
                return flightlog;
            }

            if (flightSpec.AircraftState.Structure.PaxCompartmentList.TotalNumberOfPax() == 0)
            {
                return null;
            }

            if (flightSpec.AircraftState.Structure.PaxCompartmentList.PaxCompartmentLoadType.Equals(PaxLoadType.PaxCompartments))
            {
                return flightlog;
            }

            // Zero fuel mass comes first because it reads the spec's own ZeroFuelMass and needs no
            // log. A null result from one stage makes the next stage recalculate before checking
            // its own limit.
            flightlog = TryZeroFuelMassOffloadingPax(flightSpec, flightlog);
            flightlog = TryRampMassOffloadingPax(flightSpec, flightRoute, flightCalculationType, flightlog);
            flightlog = TryTakeoffMassOffloadingPax(flightSpec, flightRoute, flightCalculationType, flightlog);
            flightlog = TryLandingMassOffloadingPax(flightSpec, flightRoute, flightCalculationType, flightlog);

            return flightlog;
        }

        private EFlightLog TryZeroFuelMassOffloadingPax(EFlightSpecification flightSpec, EFlightLog flightlog)
        {
            ASMass maxZeroFuelMassLimit = flightSpec.AircraftState.Aircraft.Type.MaxZeroFuelMass;
            if (!flightSpec.ZeroFuelMass.BiggerThan(maxZeroFuelMassLimit))
            {
                return flightlog;
            }

            // After an offload the old log no longer reflects the reduced passenger load, so null
            // forces the ramp stage to recalculate.
            if (OffLoadingPax(flightSpec, flightSpec.ZeroFuelMass, maxZeroFuelMassLimit))
            {
                return null;
            }

            return flightlog;
        }

        private EFlightLog TryRampMassOffloadingPax(EFlightSpecification flightSpec, EFlightRoute flightRoute, EFlightCalculationType flightCalculationType, EFlightLog flightlog)
        {
            // Each pass recalculates the log if it is null, stops once no passengers remain, and
            // otherwise offloads once if the ramp mass is over the limit. The loop ends when a
            // fresh mass is within the limit or no offload happened.
            bool offloaded = true;
            while (offloaded)
            {
                offloaded = false;

                if (flightlog == null)
                {
                    flightlog = (EFlightLog)FlightCalculatorAdapter.CalculateFinalizedFlightLog(flightSpec, flightRoute, flightCalculationType);
                }

                if (flightSpec.AircraftState.Structure.PaxCompartmentList.TotalNumberOfPax() == 0)
                {
                    return flightlog;
                }

                ASMass maxRampMassLimit = flightSpec.AircraftState.Aircraft.Type.MaxRampMass;
                // If the calculator returns null, the stage ends without offloading and passes
                // null on.
                if (flightlog != null && flightlog.AircraftRampMass.BiggerThan(maxRampMassLimit) && OffLoadingPax(flightSpec, flightlog.AircraftRampMass, maxRampMassLimit))
                {
                    flightlog = null;
                    offloaded = true;
                }
            }

            return flightlog;
        }

        private EFlightLog TryTakeoffMassOffloadingPax(EFlightSpecification flightSpec, EFlightRoute flightRoute, EFlightCalculationType flightCalculationType, EFlightLog flightlog)
        {
            // Same loop as the ramp stage, checked against MaxTakeOffMass.
            bool offloaded = true;
            while (offloaded)
            {
                offloaded = false;

                if (flightlog == null)
                {
                    flightlog = (EFlightLog)FlightCalculatorAdapter.CalculateFinalizedFlightLog(flightSpec, flightRoute, flightCalculationType);
                }

                if (flightSpec.AircraftState.Structure.PaxCompartmentList.TotalNumberOfPax() == 0)
                {
                    return flightlog;
                }

                ASMass maxTakeoffMassLimit = flightSpec.AircraftState.Aircraft.Type.MaxTakeOffMass;
                if (flightlog != null && flightlog.AircraftTakeoffMass.BiggerThan(maxTakeoffMassLimit) && OffLoadingPax(flightSpec, flightlog.AircraftTakeoffMass, maxTakeoffMassLimit))
                {
                    flightlog = null;
                    offloaded = true;
                }
            }

            return flightlog;
        }

        private EFlightLog TryLandingMassOffloadingPax(EFlightSpecification flightSpec, EFlightRoute flightRoute, EFlightCalculationType flightCalculationType, EFlightLog flightlog)
        {
            // Same loop as the ramp stage, checked against MaxLandingMass.
            bool offloaded = true;
            while (offloaded)
            {
                offloaded = false;

                if (flightlog == null)
                {
                    flightlog = (EFlightLog)FlightCalculatorAdapter.CalculateFinalizedFlightLog(flightSpec, flightRoute, flightCalculationType);
                }

                if (flightSpec.AircraftState.Structure.PaxCompartmentList.TotalNumberOfPax() == 0)
                {
                    return flightlog;
                }

                ASMass maxLandingMassLimit = flightSpec.AircraftState.Aircraft.Type.MaxLandingMass;
                if (flightlog != null && flightlog.AircraftLandingMass.BiggerThan(maxLandingMassLimit) && OffLoadingPax(flightSpec, flightlog.AircraftLandingMass, maxLandingMassLimit))
                {
                    flightlog = null;
                    offloaded = true;
                }
            }

            return flightlog;
        }

        /// <summary>
        /// Divides the overweight by the average passenger-plus-luggage weight, rounds up, and
        /// refills the compartments with the reduced count. For example, 180 over with 3200 pax
        /// weight and 800 luggage for 40 passengers gives an average of 100, so 2 are removed and
        /// 38 remain. It returns false when there are no passengers or no excess, which ends the
        /// callers' loops.
        /// </summary>
        private bool OffLoadingPax(EFlightSpecification flightSpec, ASMass massValue, ASMass massValueLimit)
        {
            // The compartment list must be an EPaxCompartmentList, because TotalPaxWeight is read
            // through an as cast.
            var totalPaxWeight = (flightSpec.AircraftState.Structure.PaxCompartmentList as EPaxCompartmentList).TotalPaxWeight();
            var totalluggageWeight = flightSpec.AircraftState.Structure.CargoCompartmentList.TotalLuggageWeight();
            int passengers = flightSpec.AircraftState.Structure.PaxCompartmentList.TotalNumberOfPax();

            if (passengers > 0 && massValue.BiggerThan(massValueLimit))
            {
                // Both values are expressed in the aircraft type's weight unit, so their ratio is
                // a plain number.
                var overweight = (massValue - massValueLimit).In(flightSpec.Aircraft.Type.WeightUnit);
                var averageWeight = ((totalPaxWeight + totalluggageWeight) / passengers).In(flightSpec.Aircraft.Type.WeightUnit);

                // Rounded up, so 250 over with an 100 average removes 3, not 2.
                var offLoading = Convert.ToInt32(Math.Ceiling(overweight / averageWeight));
                if (offLoading == 0 && overweight%averageWeight > 0)
                {
                    offLoading++;
                }
                
                if (offLoading > 0)
                {
                    // Clamped at zero, so 3 aboard with 5 to remove leaves 0.
                    var newPassengers = passengers - offLoading < 0 ? 0 : passengers - offLoading;

                    // Compartments are emptied and refilled with the new total as BLUE passengers,
                    // so the previous mix of passenger types is not kept.
                    flightSpec.AircraftState.Structure.PaxCompartmentList.EmptyPaxCompartments();
                    flightSpec.AircraftState.Structure.PaxCompartmentList.SetPax(newPassengers, PaxTypes.BLUE, true);
                    // When standard luggage is enabled, it is updated after the passenger change,
                    // before the next log calculation.
                    if (flightSpec.AircraftState.Structure.PaxCompartmentList.StandardLuggageEnabled)
                        flightSpec.AircraftState.Structure.PaxCompartmentList.UpdateStandardLuggage();
                    return true;
                }
            }

            return false;
        }
    }
}
