/*
 * Models flight events that span a time interval, keeping an end time, end position and end fuel
 * state alongside the start values held by the EFlightEvent base. EFlightIntervalEvent checks at
 * construction that the interval runs forward in time and that fuel does not rise. ExitTime,
 * EventDuration and FuelConsumption are derived from the stored start and end values.
 * EFlightCompositeEvent builds one interval from a first event's start to a last event's position
 * and entry fuel. It keeps a list of component events that AddEvent appends to after checking
 * order and fuel against the composite's start.
 */
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASAviationCodes.ICAO;
using System;
using System.Collections.Generic;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry;
using SelnoTix.Domain.ASFlight.Entity.FlightEvent;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASFlight.Entity.FlightSequence;
using NavEvent = SelnoTix.Domain.ASFlight.FlightEvent.EFlightNavEvent;
using CruiseSequence = SelnoTix.Domain.ASFlight.FlightEvent.ECruiseStageEventSequence;
using TakeoffSequence = SelnoTix.Domain.ASFlight.FlightEvent.ETakeoffEventSequence;
using LandingSequence = SelnoTix.Domain.ASFlight.FlightEvent.ELandingStageEventSequence;
using PhaseChangeEvent = SelnoTix.Domain.ASFlight.FlightEvent.EFlightPhaseChangeEvent;
using EFlightPhase = SelnoTix.Domain.ASFlight.Entity.FlightSequence.FlightPhase.EFlightPhase;
using SelnoTix.Domain.ASFlight.Entity.FlightSequence.FlightPhase;
using SelnoTix.Domain.ASFlight.FlightEvent;
using SelnoTix.Domain.ASFlight.FlightPhase;

namespace SelnoTix.Domain.ASFlight.FlightEvent
{
    public class EFlightIntervalEvent : EFlightEvent
    {
        #region Constructors
        protected EFlightIntervalEvent(System.DateTime eventStartTime, System.DateTime eventEndTime, ASSphereCoord3D<double, int> startPosition,
                                       ASSphereCoord3D<double, int> endPosition,  EFuelState fuelStartState, EFuelState fuelEndState,
                                       FlightEventProcedure proc, EFlightPhase phase)
                                       :
                                       base(eventStartTime, startPosition, fuelStartState, proc, phase)
        {
            // Equal start and end times are accepted and give a zero duration. An end of 09:59
            // against a start of 10:00 throws, and so does 4000 kg at the start with 4100 kg at
            // the end. EntryTime has already been set by the base constructor when this check
            // runs.
            if(eventEndTime < EntryTime || fuelEndState.GetInitialFuelMass() > fuelStartState.GetInitialFuelMass())
            { throw new System.ArgumentException(); }

            m_EndTime = eventEndTime;
            m_EndPosition = endPosition;
            m_EndFuelState = fuelEndState;
        }
        #endregion

        #region Custom Getter / Setters
        public override DateTime ExitTime
        {
            get
            {
                return m_EndTime.GetValueOrDefault();
            }
        }

        public virtual TimeSpan EventDuration
        {
            // Never negative, because the constructor rejects an end before the start; for example
            // 10:00 to 10:45 gives 45 minutes.
            get { return m_EndTime.GetValueOrDefault() - EntryTime; }
        }

        public virtual ASSphereCoord3D<double, int> EndPosition
        {
            get { return m_EndPosition; }
            set { m_EndPosition = value; }
        }

        public virtual ASMass FuelConsumption
        {
            get
            {
                // Start minus end, so the result is zero or positive for any interval that passed
                // the constructor check, for example 5000 kg at the start and 4000 kg at the end
                // gives 1000 kg.
                return EntryFuelState.GetInitialFuelMass() - m_EndFuelState.GetInitialFuelMass();
            }
        }
        #endregion

        #region Fields
        private DateTime? m_EndTime;
        private ASSphereCoord3D<double, int> m_EndPosition;
        private EFuelState m_EndFuelState;
        #endregion        
    }

    /// <summary>
    /// This class contains an aggregate set of flight events that occur in sequence.
    /// These events will aggregate into a single flight event, allowing for simple access of the the composite event and 
    /// its component events.
    /// </summary>
    public class EFlightCompositeEvent : EFlightIntervalEvent
    {
        /// <summary>
        /// The end fuel state is the last event's entry fuel, not an exit state, and the phase and
        /// procedure come from the first event. The casts throw if either event's fuel state or the
        /// first event's phase is not an EFuelState or EFlightPhase instance.
        /// </summary>
        public EFlightCompositeEvent(EFlightEvent firstEvent, EFlightEvent lastEvent)
            : base(firstEvent.EntryTime, lastEvent.ExitTime, firstEvent.Position, lastEvent.Position,
                    (EFuelState)firstEvent.EntryFuelState, (EFuelState)lastEvent.EntryFuelState, firstEvent.ProcValue,
                    (EFlightPhase)firstEvent.Phase)
        {
            m_Events = new List<EFlightEvent>();
            m_Events.Add(firstEvent);
            m_Events.Add(lastEvent);
        }

        public bool AddEvent(EFlightEvent newEvent)
        {
            // Check for valid addition
            if(EntryTime > newEvent.EntryTime)                          { return false; }
            // An event that starts before the composite, or carries more fuel at entry than the
            // composite had at its start, is rejected with false. Adding an event leaves the
            // composite's end time, position and fuel as they were.
            if(EntryFuelState.GetInitialFuelMass() < newEvent.EntryFuelState.GetInitialFuelMass()) { return false; }

            // Add the event to the sequence list
            m_Events.Add(newEvent);

            return true;
        }

        #region Fields
        private List<EFlightEvent> m_Events;
        #endregion
    }
}
