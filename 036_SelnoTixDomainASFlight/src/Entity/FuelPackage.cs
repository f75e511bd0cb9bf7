/*
 * Models planned fuel and its burn along a flight. EFuelPackage keeps fuel components in pounds,
 * sums them into TotalFuel and picks or adds the alternate fuel according to two rule flags fixed
 * at construction. CreateFuelBurnSequence walks a flight sequence from the ramp event through the
 * phase events to on-block, passing one fuel mass by ref through abstract per-phase hooks. Each
 * result is stored as an EFuelBurnState in an EFuelBurnSequence keyed by event entry time.
 * SetTripFuel changes trip fuel, can rescale the other parts to keep the total, and then
 * recomputes the minimum required fuel.
 */
using SelnoTix.Domain.ASFlight.Entity.FlightEvent;
using SelnoTix.Domain.ASFlight.Entity.FlightSequence;
using SelnoTix.Domain.ASFlight.Entity.FlightSequence.FlightPhase;
using SelnoTix.Domain.ASFlight.FlightEvent;
using SelnoTix.Domain.ASFlight.FlightPhase;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System;
using System.Collections.Generic;
using System.Linq;

using SelnoTix.Utility.ASUnits.ASMass;


namespace SelnoTix.Domain.ASFlight.Entity
{
    public class EFuelBurnState
    {
        /// <summary>
        /// The phase is copied from the event here, so later setting Event does not change Phase; a
        /// null event would fail on this first line, which is why EFuelBurnSequence.Add checks for
        /// null before constructing.
        /// </summary>
        public EFuelBurnState(EFlightEvent currEvent, ASMass currFuelMass)
        {
            m_Phase = currEvent.Phase;
            m_Event = currEvent;
            m_FuelMass = currFuelMass;
        }

        public IEFlightPhase Phase
        {
            get
            {
                return m_Phase;
            }
            set
            {
                m_Phase = value;
            }
        }

        public IEFlightEvent Event
        {
            get
            {
                return m_Event;
            }
            set
            {
                m_Event = value;
            }
        }

        public ASMass FuelMass
        {
            get
            {
                return m_FuelMass;
            }
            set
            {
                m_FuelMass = value;
            }
        }

        private IEFlightPhase m_Phase;
        private IEFlightEvent m_Event;
        private ASMass m_FuelMass;
    }

    /// <summary>
    /// Keyed by each event's EntryTime, so two events entered at the same moment cannot both be
    /// stored.
    /// </summary>
    public class EFuelBurnSequence : Dictionary<DateTime, EFuelBurnState>
    {
        /// <summary>
        /// Returns false instead of throwing on a null event, a null fuel mass or an entry time
        /// already present. For example, a second event at an existing time is dropped and the
        /// first one's state is kept. CreateFuelBurnSequence ignores this result.
        /// </summary>
        public bool Add(EFlightEvent currEvent, ASMass fuel)
        {
            if ((currEvent == null) || (fuel == null) || ContainsKey(currEvent.EntryTime))
            {
                return false;
            }

            base.Add(currEvent.EntryTime, new EFuelBurnState(currEvent, fuel));

            return true;
        }

        /// <summary>
        /// Linear scan over all states; false for an empty sequence.
        /// </summary>
        public bool ContainsPhase(FlightPhaseCode phase)
        {
            foreach (EFuelBurnState state in Values)
            {
                if (state.Phase.PhaseCode == phase)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Deferred query evaluated on enumeration, so it reflects states added after the call and
        /// repeats a phase code once per state that has it.
        /// </summary>
        public IEnumerable<FlightPhaseCode> GetAvailablePhases()
        {
            return from s in Values select s.Phase.PhaseCode;
        }

        /// <summary>
        /// First here means first in the enumeration of Values; returns null when no state has the
        /// phase.
        /// </summary>
        public EFuelBurnState GetFirstState(FlightPhaseCode phase)
        {
            foreach (EFuelBurnState state in Values)
            {
                if (state.Phase.PhaseCode == phase)
                {
                    return state;
                }
            }
            return null;
        }
    }

    /// <summary>
    /// Ultimate fuel package interface
    /// </summary>
    public abstract class EFuelPackage
    {
        /// <summary>
        /// When set, CalcAlternateFuel under the default rules takes alternate 1 even if alternate
        /// 2 needs more fuel.
        /// </summary>
        private bool m_Alt2InfoOnly;

        /// <summary>
        /// When set, CalcAlternateFuel adds both alternates instead of choosing one of them.
        /// </summary>
        private bool m_useNonJarRules;

        private ASMass m_TaxiFuel = ASMass.Create<Pound>(0);
        private ASMass m_TripFuel = ASMass.Create<Pound>(0);
        private ASMass m_ContingencyFuel = ASMass.Create<Pound>(0);
        private ASMass m_HoldingFuel = ASMass.Create<Pound>(0);
        /// <summary>
        /// Backing field of HoldingFuel, while m_HoldingFuel backs FinalReserve. The constructor
        /// reassigns m_HoldingFuel but not this field, so it keeps its own zero initializer.
        /// </summary>
        private ASMass m_HoldingFuelV2 = ASMass.Create<Pound>(0);
        private ASMass m_CompanyFuel = ASMass.Create<Pound>(0);
        private ASMass m_Alt1Fuel = ASMass.Create<Pound>(0);
        private ASMass m_Alt2Fuel = ASMass.Create<Pound>(0);
        private ASMass m_DAltFuel = ASMass.Create<Pound>(0);
        private ASMass m_ExtraFuel = ASMass.Create<Pound>(0);
        private ASMass m_MinimumRequiredFuel = ASMass.Create<Pound>(0);
        private ASMass m_ActualFuel = ASMass.Create<Pound>(0);

        /// <summary>
        /// Constructs a FuelPackage
        /// </summary>
        /// <param name="alt2InfoOnly"></param>
        /// <param name="useNonJarRules"></param>
        protected EFuelPackage(bool alt2InfoOnly, bool useNonJarRules)
        {
            // One zero-pound mass assigned to every component below, so all parts, and with them
            // TotalFuel, start at zero. MaximumAllowedFuel, MinimumPossibleTripFuel and
            // MinimumPossibleActualFuel are not set and stay null.
            ASMass m = ASMass.Create<Pound>(0);
            m_Alt2InfoOnly = alt2InfoOnly;
            m_useNonJarRules = useNonJarRules;

            m_TaxiFuel = m;
            m_TripFuel = m;
            m_ContingencyFuel = m;
            m_HoldingFuel = m;
            m_CompanyFuel = m;
            m_Alt1Fuel = m;
            m_Alt2Fuel = m;
            m_DAltFuel = m;
            m_ExtraFuel = m;
            m_MinimumRequiredFuel = m;
            m_ActualFuel = m;

            // BallastFuel starts at zero like the other components; HoldingFuel is also left at
            // its own field value.
            AdditionalFuel = m;
            BallastFuel = m;

            ETOPSMissingFuelAtSomeETP = m;
        }

        /// <summary>
        /// Order matters because each hook receives the fuel left by the previous one through
        /// currFuel. A failing ramp or on-block hook returns null and discards everything built so
        /// far, while a failing phase hook throws ASFlightParserException.
        /// </summary>
        public EFuelBurnSequence CreateFuelBurnSequence(EFlightSequence flightSequence)
        {
            EFuelBurnSequence fuelSequence = new EFuelBurnSequence();

            // Get Ramp fuel
            EFlightRampEvent rampEvent = (EFlightRampEvent)flightSequence.RampEvent;
            // Starts null; the ramp hook is expected to produce the first fuel mass, otherwise Add
            // would reject the ramp state.
            ASMass currFuel = null;
            if (!calculateRampFuel(rampEvent, ref currFuel))
            {
                return null;
            }
            fuelSequence.Add(rampEvent, currFuel);

            // The explicit element type makes foreach cast each phase event, so an element of
            // another type throws InvalidCastException.
            foreach (EFlightPhaseChangeEvent currEvent in flightSequence.PhaseEvents)
            {
                // On-block is handled after the loop from the sequence's own on-block event, and
                // NA events carry no fuel step.
                if (currEvent.Phase.PhaseCode == FlightPhaseCode.NA || currEvent.Phase.PhaseCode == FlightPhaseCode.OnBlockPhase)
                {
                    continue;
                }

                // Takeoff is tested first, then cruise, and every remaining phase code goes to the
                // landing hook.
                if (EFlightStage.IsTakeoffPhase(currEvent.Phase))
                {
                    if (!calculateTakeoffFuel(currEvent, ref currFuel))
                    {
                        throw new ASFlightParserException("Unable to parse flight sequence");
                    }
                    else
                    {
                        fuelSequence.Add(currEvent, currFuel);
                    }
                }
                else if (EFlightStage.IsCruisePhase(currEvent.Phase))
                {
                    if (!calculateInflightFuel(currEvent, ref currFuel))
                    {
                        throw new ASFlightParserException("Unable to parse inflight fueling sequence.");
                    }
                    else
                    {
                        fuelSequence.Add(currEvent, currFuel);
                    }
                }
                else
                {
                    // Any phase that is neither takeoff nor cruise ends up here.
                    if (!calculateLandingFuel(currEvent, ref currFuel))
                    {
                        throw new ASFlightParserException("Unable to parse inflight fueling sequence.");
                    }
                    else
                    {
                        fuelSequence.Add(currEvent, currFuel);
                    }
                }
            }

            // If on block in flight event sequence
            EFlightOnBlockEvent onblockEvent = (EFlightOnBlockEvent)flightSequence.OnBlockEvent;
            // Skipped when there is no on-block event. The ContainsPhase check keeps a second
            // on-block state out of the sequence, since the loop above already skips on-block
            // phase events.
            if (onblockEvent != null && !fuelSequence.ContainsPhase(FlightPhaseCode.OnBlockPhase))
            {
                if (!calculateOnBlockFuel(onblockEvent, ref currFuel))
                {
                    return null;
                }
                fuelSequence.Add(onblockEvent, currFuel);
            }


            return fuelSequence;
        }

        /// <summary>
        /// Each hook returns false on failure and otherwise replaces nextFuel with the fuel at that
        /// event.
        /// </summary>
        protected abstract bool calculateRampFuel(EFlightEvent rampEvent, ref ASMass nextFuel);
        protected abstract bool calculateTakeoffFuel(EFlightEvent takeoffEvent, ref ASMass nextFuel);
        protected abstract bool calculateInflightFuel(EFlightEvent inFlightEvent, ref ASMass nextFuel);
        protected abstract bool calculateLandingFuel(EFlightEvent landingEvent, ref ASMass nextFuel);
        protected abstract bool calculateOnBlockFuel(EFlightEvent rampEvent, ref ASMass nextFuel);

        /// <summary>
        /// Division binds before subtraction, so only half the taxi fuel is removed. With a total
        /// of 20000, trip fuel of 12000 and taxi fuel of 400, the result is 20000 - 12000 - 200 =
        /// 7800 lb.
        /// </summary>
        protected ASMass calculateLandingFuel()
        {
            return TotalFuel - TripFuel - TaxiFuel / 2.0;
        }

        #region ComponentsDisplayed

        /// <summary>
        /// Returns taxifuel
        /// </summary>
        /// <returns></returns>
        public ASMass TaxiFuel
        {
            get
            {
                return m_TaxiFuel;
            }
            set
            {
                m_TaxiFuel = value;
            }
        }

        /// <summary>
        /// Returns fuel for trip
        /// </summary>
        /// <returns></returns>
        public ASMass TripFuel
        {
            get
            {
                return m_TripFuel;
            }
            set
            {
                m_TripFuel = value ;
            }
        }

        /// <summary>
        /// Contingency fuel
        /// </summary>
        /// <returns></returns>
        public ASMass ContingencyFuel 
        {
            get 
            {
                return m_ContingencyFuel; 
            }
            set
            {
                m_ContingencyFuel = value;
            }
        }

        /// <summary>
        /// Returns additional fuel for ETOPS, see EAircraftData.SectorWithFuelPenaltyRange
        /// </summary>
        public ASMass AdditionalFuel { get; set; }

        /// <summary>
        /// Returns amount of missing fuel when flying ETOPS that would be additional fuel if the ETPs are the alternates.
        /// </summary>
        public ASMass ETOPSMissingFuelAtSomeETP { get; set; }        

        /// <summary>
        /// Holding Fuel
        /// </summary>
        /// <returns></returns>
        public ASMass HoldingFuel 
        { 
            // Reads m_HoldingFuelV2, not m_HoldingFuel, which belongs to FinalReserve.
            get
            {
                return m_HoldingFuelV2;
            }

            set
            {
                m_HoldingFuelV2 = value;
            }
        }

        /// <summary>
        /// Final Reserve
        /// </summary>
        /// <returns></returns>
        public ASMass FinalReserve 
        { 
            // Backed by m_HoldingFuel; TotalFuel counts this and HoldingFuel as separate terms.
            get
            {
                return m_HoldingFuel;
            }
            set
            {
                m_HoldingFuel = value;
            }

        }

        /// <summary>
        /// Company fuel
        /// </summary>
        /// <returns></returns>
        public ASMass CompanyFuel
        {
            get
            {
                return m_CompanyFuel;
            }
            set
            {
                m_CompanyFuel = value;
            }
        }

        /// <summary>
        /// Extra fuel
        /// </summary>
        /// <returns></returns>
        public ASMass ExtraFuel 
        { 
            get
            {
                return m_ExtraFuel;
            }
            set
            {
                m_ExtraFuel = value;
            }
        }

        /// <summary>
        /// Ballast refuel width ballast fuel
        /// </summary>
        public ASMass BallastFuel { get; set; }

        /// <summary>
        /// Alternate 1 fuel
        /// </summary>
        /// <returns></returns>
        public ASMass Alt1Fuel
        {
            get
            {
                return m_Alt1Fuel;
            }
            set
            {
                m_Alt1Fuel = value;
            }
        }

        /// <summary>
        /// Alternate 2 fuel
        /// </summary>
        /// <returns></returns>
        public ASMass Alt2Fuel
        {
            get
            {
                return m_Alt2Fuel;
            }
            set
            {
                m_Alt2Fuel = value;
            }
        }

        /// <summary>
        /// Departure Alternate fuel
        /// </summary>
        /// <returns></returns>
        public ASMass DAltFuel
        {
            get
            {
                return m_DAltFuel;
            }
            set
            {
                m_DAltFuel = value;
            }
        }

        #endregion


        /// <summary>
        /// Actually loaded
        /// </summary>
        public ASMass ActualFuel
        {
            get
            {
                return m_ActualFuel;
            }
            set
            {
                m_ActualFuel = value;
            }
        }

        /// <summary>
        /// Configured minimum required Fuel
        /// </summary>
        public ASMass MinimumRequiredFuel
        {
            get
            {
                return m_MinimumRequiredFuel;
            }
            set
            {
                m_MinimumRequiredFuel = value;
            }
        }

        /// <summary>
        /// Maximum trip ability
        /// </summary>
        public ASMass MaximumAllowedFuel { get; set; }

        /// <summary>
        /// Minimum possible trip ability
        /// </summary>
        public ASMass MinimumPossibleTripFuel { get; set; }

        /// <summary>
        /// Minimum fuel which is required right now.
        /// </summary>
        public ASMass MinimumPossibleActualFuel { get; set; }

        /// <summary>
        /// Retrieve fuel for alternate (Alt1 and Alt2 - only one)
        /// </summary>
        /// <returns></returns>
        public ASMass CalcAlternateFuel
        {
            get
            {
                // Returned unchanged only when both alternates are null.
                var fuel = ASMass.Create();

                if (Alt1Fuel == null && Alt2Fuel == null)
                {
                    return fuel;
                }

                // With both present, Alt1 1500 and Alt2 1800 give 3300 under non-JAR rules and
                // 1800 otherwise, or 1500 when alternate 2 is info only. On a tie the comparison
                // is false, so Alt2Fuel is returned.
                if ( (Alt1Fuel != null) && (Alt2Fuel != null ))
                {
                    if (m_useNonJarRules == true)
                    {
                        return Alt1Fuel + Alt2Fuel;
                    }
                    else
                    {
                        if ((Alt1Fuel > Alt2Fuel) || m_Alt2InfoOnly)
                        {
                            fuel = Alt1Fuel;
                        }
                        else
                        {
                            fuel = Alt2Fuel;
                        }

                        return fuel;
                    }
                }

                //
                // One alternate is null ?
                //
                if (Alt2Fuel == null)
                {
                    // Here exactly one alternate is null, so the other one is returned.
                    fuel = Alt1Fuel;
                }

                if (Alt1Fuel == null)
                {
                    fuel = Alt2Fuel;
                }

                return fuel;
            }
        }

        /// <summary>
        /// Retrieve the total quantity of fuel
        /// </summary>
        /// <returns></returns>
        public ASMass TotalFuel
        {
            get
            {
                // Adds ten terms, with alternates reduced to CalcAlternateFuel. DAltFuel,
                // ActualFuel, MinimumRequiredFuel and ETOPSMissingFuelAtSomeETP are not part of
                // the sum.
                return TaxiFuel +
                       TripFuel + CompanyFuel + ExtraFuel + CalcAlternateFuel + ContingencyFuel + FinalReserve + AdditionalFuel + HoldingFuel + BallastFuel;
            }
        }

        /// <summary>
        /// Changes the amount of trip fuel
        /// </summary>
        /// <param name="newTripFuel">Trip fuel</param>
        public bool SetTripFuel(ASMass newTripFuel, bool adjustToSameTotal = false)
        {
            // Zero or negative trip fuel returns false and leaves every component unchanged.
            if (newTripFuel.In<Pound>() <= 0.0)
            {
                return false;
            }

            if (adjustToSameTotal)
            {
                // This is the total without trip, company, alternate, additional, holding and
                // ballast fuel. Only when the total can hold the new trip fuel are the other parts
                // rescaled, so that the total stays the same.
                var totalWithoutBock = TotalFuel - TripFuel - CompanyFuel - CalcAlternateFuel - AdditionalFuel - HoldingFuel - BallastFuel;
                if (totalWithoutBock.In<Pound>() > 0.0 && totalWithoutBock + TripFuel >= newTripFuel)
                {
                    // If totalWithoutBock is zero we never get here, so the shares below never
                    // divide by zero.
                    var taxiPart = TaxiFuel.In<Pound>() / totalWithoutBock.In<Pound>();
                    var contPart = ContingencyFuel.In<Pound>() / totalWithoutBock.In<Pound>();
                    var holdPart = FinalReserve.In<Pound>() / totalWithoutBock.In<Pound>();
                    // With taxi 200, contingency 600, final reserve 1200 and extra 0, the base is
                    // 2000; raising trip fuel from 10000 to 11000 leaves 1000, giving taxi 100,
                    // contingency 300, final reserve 600 and extra 0. Extra is excluded from the
                    // shares, so any extra fuel it had before is replaced by the leftover.
                    var remaining = TotalFuel - newTripFuel - CompanyFuel - CalcAlternateFuel - AdditionalFuel - HoldingFuel - BallastFuel;
                    TaxiFuel = remaining * taxiPart;
                    ContingencyFuel = remaining * contPart;
                    FinalReserve = remaining * holdPart;
                    ExtraFuel = remaining - TaxiFuel - ContingencyFuel - FinalReserve;
                }
            }

            // Also reached when the rescale condition fails; the other parts then keep their
            // values and the total changes by the difference in trip fuel.
            TripFuel = newTripFuel;

            // Overwrites any configured value with the sum of taxi, trip, contingency, final
            // reserve, company and alternate fuel. Extra, additional, holding and ballast fuel are
            // left out.
            MinimumRequiredFuel = TaxiFuel + TripFuel + ContingencyFuel + FinalReserve + CompanyFuel + CalcAlternateFuel;

            return true;
        }
    }
}
