/*
 * Defines a navigation event that marks a switch between flight procedures. Every constructor
 * records the previous procedure and validates the switch, throwing
 * ASFlightParserProcedureException when the order is rejected, so a rejected switch never yields
 * an object. The event's time, position, fuel state, procedure and phase come either from the
 * following instant event or from explicit arguments. When rejecting, the constructors choose a
 * procedure to report as missing alongside the new one.
 */
using System;

using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Domain.ASFlight.FlightEvent;
using SelnoTix.Domain.ASFlight.Entity.FlightEvent;
using SelnoTix.Domain.ASFlight.Entity.FlightSequence.FlightPhase;

namespace SelnoTix.Domain.ASFlight.FlightEvent
{
    public class EFlightProcedureChangeEvent : EFlightNavEvent
    {
        /// <summary>
        /// Starts as OffBlock, but every constructor overwrites it with the previous procedure.
        /// </summary>
        private FlightEventProcedure m_previousFlightEventProcedure = FlightEventProcedure.OffBlock;
        /// <summary>
        /// Event for change og event procedure.
        /// </summary>
        public EFlightProcedureChangeEvent(
            FlightEventProcedure currProc,
            EFlightInstantEvent nextEvent)
            : base(nextEvent.EntryTime, nextEvent.Position, (EFuelState)nextEvent.EntryFuelState, nextEvent.ProcValue, (EFlightPhase)nextEvent.Phase)
        {
            // The casts of EntryFuelState and Phase in the base call throw InvalidCastException if
            // nextEvent holds other implementations. A null nextEvent fails there, before this
            // body runs.
            m_previousFlightEventProcedure = currProc;

            // Validation is skipped entirely when either procedure is NoValue, so that change is
            // accepted.
            if (m_previousFlightEventProcedure != FlightEventProcedure.NoValue && nextEvent.ProcValue != FlightEventProcedure.NoValue)
            {
                // This constructor decides rejection with EFlightEvent.Compare, not with the raw
                // enum comparison used by the other two constructors; a negative result means the
                // pair is refused.
                if (EFlightEvent.Compare(m_previousFlightEventProcedure, nextEvent.ProcValue) < 0)
                {
                    FlightEventProcedure missingProc;

                    // Maps the previous procedure to the one reported missing: EnteredInAirspace
                    // gives OffBlock, OffBlock gives Takeoff, and Takeoff gives Takeoff. Any other
                    // previous procedure throws immediately, carrying only that procedure.
                    if (m_previousFlightEventProcedure == FlightEventProcedure.EnteredInAirspace)
                    {
                        missingProc = FlightEventProcedure.OffBlock;
                    }
                    else
                    {
                        if (m_previousFlightEventProcedure == FlightEventProcedure.OffBlock)
                        {
                            missingProc = FlightEventProcedure.Takeoff;
                        }
                        else
                        {
                            if (m_previousFlightEventProcedure == FlightEventProcedure.Takeoff)
                            {
                                missingProc = FlightEventProcedure.Takeoff;
                            }
                            else
                            {
                                throw new ASFlightParserProcedureException(m_previousFlightEventProcedure);
                            }
                        }
                    }

                    // Reached on every rejected path that did not already throw, so a rejected
                    // change always ends in an exception.
                    throw new ASFlightParserProcedureException(missingProc, nextEvent.ProcValue);
                }
            }
        }
        /// <summary>
        /// Event for change og event procedure.
        /// </summary>
        public EFlightProcedureChangeEvent(
            EFlightInstantEvent prevEvent,
            EFlightInstantEvent nextEvent)
            : base(nextEvent.EntryTime, nextEvent.Position, (EFuelState)nextEvent.EntryFuelState, nextEvent.ProcValue, (EFlightPhase)nextEvent.Phase)
        {
            // The previous procedure is read from prevEvent, so a null prevEvent throws here.
            m_previousFlightEventProcedure = prevEvent.ProcValue;

            // Compares the enum values directly, so the next procedure must come strictly later in
            // declaration order. Equal procedures are rejected as well.
            if (m_previousFlightEventProcedure >= nextEvent.ProcValue)
            {
                FlightEventProcedure missingProc;

                // Example: previous OffBlock with next OffBlock throws, reporting Takeoff as
                // missing. A previous NoValue or Takeoff reports NoValue.
                switch (m_previousFlightEventProcedure)
                {
                    case FlightEventProcedure.OffBlock:
                        missingProc = FlightEventProcedure.Takeoff;
                        break;
                    case FlightEventProcedure.NoValue:
                        missingProc = FlightEventProcedure.NoValue;
                        break;
                    case FlightEventProcedure.Takeoff:
                        missingProc = FlightEventProcedure.NoValue;
                        break;
                    default:
                        // For any other procedure, the one reported missing is the enum value
                        // directly after the previous procedure.
                        missingProc = m_previousFlightEventProcedure + 1;
                        break;
                }
                throw new ASFlightParserProcedureException(missingProc, nextEvent.ProcValue);
            }
        }
        /// <summary>
        /// Constructor only meanted to be used to create Procedure in first Procedure state.
        /// </summary>
        /// <param name="eventTime">Entry time of airspace.</param>
        /// <param name="navPosition">Position of airspace.</param>
        /// <param name="fuelState">Entry fuel state of airspace.</param>
        /// <param name="prevProc">This should be "EnteredInAirspace".</param>
        public EFlightProcedureChangeEvent(
            DateTime eventTime,
            ASSphereCoord3D<double, Int32> navPosition,
            EFuelState fuelState,
            FlightEventProcedure prevProc,
            FlightEventProcedure newProc,
            EFlightPhase phase)
            : base(eventTime, navPosition, fuelState, newProc, phase)
        {
            // Unlike the other constructors, the new procedure comes from the newProc argument
            // rather than from another event, and the phase is used as given.
            m_previousFlightEventProcedure = prevProc;

            // Applies the same ordering rule and missing-procedure mapping as the event-to-event
            // constructor, here to prevProc and newProc. For example, prevProc EnteredInAirspace
            // falls to the default branch, so an equal or earlier newProc reports the value after
            // EnteredInAirspace.
            if (prevProc >= newProc)
            {
                FlightEventProcedure missingProc;

                switch (m_previousFlightEventProcedure)
                {
                    case FlightEventProcedure.OffBlock:
                        missingProc = FlightEventProcedure.Takeoff;
                        break;
                    case FlightEventProcedure.NoValue:
                        missingProc = FlightEventProcedure.NoValue;
                        break;
                    case FlightEventProcedure.Takeoff:
                        missingProc = FlightEventProcedure.NoValue;
                        break;
                    default:
                        missingProc = m_previousFlightEventProcedure + 1;
                        break;
                }
                throw new ASFlightParserProcedureException(missingProc, newProc);
            }
        }
    }
}
