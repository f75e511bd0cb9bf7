/*
 * Parses semicolon-separated flight sequence records against the previous flight event. ParseEvent
 * splits a record into fields and asks getEventType which kinds of change the record shows. It
 * then builds one event per kind through parseEvent and wraps several results in a composite
 * event. The three stage methods parse a record with FFlightLogElementData.TryParse, turn its
 * StateId into a phase, and report whether that phase belongs to the takeoff, cruise or landing
 * stage. The detection and building methods are virtual or protected, so subclasses can change how
 * changes are found.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASFlight.Entity.FlightSequence.FlightPhase;
using SelnoTix.Domain.ASFlight.Entity.FlightEvent;
using SelnoTix.Domain.ASFlight.FlightEvent;
using SelnoTix.Domain.ASFlight.FlightPhase;

namespace SelnoTix.Domain.ASFlight
{
    public class MFlightSequenceStringParser
    {
        #region instance variables

        string m_SequenceString;

        #endregion

        #region Constructors

        public MFlightSequenceStringParser(string flightSequenceString)
        {
            m_SequenceString = flightSequenceString;
        }
        #endregion

        #region instance methods

        /// <summary>
        /// ParseEvent returns true only when at least one event was built. For example, a record
        /// with a new phase and a new flight level gives two types, and if both build events the
        /// result is one EFlightCompositeEvent holding them in the order the types were found.
        /// </summary>
        public virtual bool ParseEvent
        (
            string flightSequenceElement,
            EFlightEvent previousState,
            out EFlightEvent eventInstance
        )
        {
            // Every ';' splits the record, and empty fields are kept, so the field positions read
            // by getEventType stay fixed.
            string[] items = flightSequenceElement.Split(';');
            List<EventType> types = new List<EventType>();

            if (!getEventType(items, previousState, ref types) || types.Count == 0)
            {
                eventInstance = null;
                return false;
            }

            if (types.Count > 1)
            {
                // Types whose parseEvent result is null are dropped. A single survivor is returned
                // on its own, and no survivors gives false with a null event.
                List<EFlightEvent> events = new List<EFlightEvent>(types.Count);
                foreach (EventType type in types)
                {
                    EFlightEvent fltEvent = parseEvent(type, items, previousState);
                    if (fltEvent != null)
                        events.Add(fltEvent);
                }
                if (events.Count > 1)
                {
                    // The composite is built from the first two events, and the loop appends any
                    // further events in order.
                    var res = new EFlightCompositeEvent(events[0], events[1]);
                    int index = 2;
                    while (index < events.Count)
                        res.AddEvent(events[index++]);
                    eventInstance = res;
                }
                else if (events.Count == 1)
                {
                    eventInstance = events[0];
                }
                else
                {
                    eventInstance = null;
                    return false;
                }
                return true;
            }
            else if (types.Count == 1)
            {
                eventInstance = parseEvent(types[0], items, previousState);
                return eventInstance != null;
            }

            eventInstance = null;
            return false;
        }


        /// <summary>
        /// When parsing fails, phase is null. When the phase is outside the stage, the method still
        /// returns false but leaves phase and retVal set, so callers can inspect the record anyway.
        /// The cruise and landing methods below follow the same pattern with their own stage test.
        /// </summary>
        public virtual bool ParseTakeoffStageEvent(string element, out EFlightPhase phase, out FFlightLogElementData retVal)
        {
            if (!FFlightLogElementData.TryParse(element, out retVal))
            {
                phase = null;
                return false;
            }

            // Casting an int to an enum does not check the value, so an unknown StateId still
            // produces a phase, and only the stage test rejects it.
            phase = new EFlightPhase((ASInterfaces.EntityInterfaces.FlightPhaseCode)retVal.StateId);
            if (!EFlightStage.IsTakeoffPhase(phase))
            {
                return false;
            }

            return true;
        }


        public virtual bool ParseCruiseStageEvent(string element, out EFlightPhase phase, out FFlightLogElementData retVal)
        {
            if (!FFlightLogElementData.TryParse(element, out retVal))
            {
                phase = null;
                return false;
            }

            phase = new EFlightPhase((ASInterfaces.EntityInterfaces.FlightPhaseCode)retVal.StateId);
            if (!EFlightStage.IsCruisePhase(phase))
            {
                return false;
            }

            return true;
        }

        public virtual bool ParseLandingStageEvent(string element, out EFlightPhase phase, out FFlightLogElementData retVal)
        {
            if (!FFlightLogElementData.TryParse(element, out retVal))
            {
                phase = null;
                return false;
            }

            phase = new EFlightPhase((ASInterfaces.EntityInterfaces.FlightPhaseCode)retVal.StateId);
            if (!EFlightStage.IsLandingPhase(phase))
            {
                return false;
            }

            return true;
        }

        protected virtual bool getEventType
        (
            string[] items,
            EFlightEvent previousState,
            ref List<EventType> types
        )
        {
            // A record needs at least 27 fields. The checks below read fields 1, 5, 6, 11 and 14,
            // and their order sets the order of the types and so of the events in a composite.
            if (items.Count() <= 26) { return false; }
            if (isFlightPhaseChange(items[1], previousState)) { types.Add(EventType.FlightPhaseChange); }
            if (isWaypointChange(items[5], items[6], previousState)) { types.Add(EventType.WaypointChange); }
            if (isFIRChange(items[11], previousState)) { types.Add(EventType.FIRChange); }
            if (isFLUnitChange(items[14], previousState)) { types.Add(EventType.FLUnitChange); }
            if (isFLChange(items[14], previousState)) { types.Add(EventType.FLChange); }

            return types.Count > 0;
        }

        protected virtual bool isFlightPhaseChange(string stateIdStr, EFlightEvent previousState)
        {
            int stateId = -1;
            if (!Int32.TryParse(stateIdStr, out stateId)) return false;
            // previousState and its Phase must be non-null. A non-numeric field counts as no
            // change, while "3" against a previous phase code of 2 counts as a change.
            return ((int)previousState.Phase.PhaseCode == stateId) ? false : true;
        }

        protected virtual bool isWaypointChange
        (
            string latitudeStr,
            string longitudeStr,
            EFlightEvent previousState
        )
        {
            return false;
        }

        protected virtual bool isFIRChange(string firStr, EFlightEvent previousState)
        {
            return false;
        }

        protected virtual bool isFLUnitChange(string flStr, EFlightEvent previousState)
        {
            return false;
        }

        protected virtual bool isSpeedChange(
            string groundSpeedStr,
            EFlightEvent previousState)
        {
            return false;
        }

        protected virtual bool isFLChange(string flStr, EFlightEvent previousState)
        {
            return false;
        }

        protected EFlightEvent parseEvent(EventType type, string[] items, EFlightEvent previousState)
        {
            return null;
        }

        #endregion

        #region nested types

        /// <summary>
        /// The kinds of change a record can show compared with the previous event. A single record
        /// can yield several of them.
        /// </summary>
        protected enum EventType
        {
            FlightPhaseChange,
            WaypointChange,
            FIRChange,
            FLUnitChange,
            SpeedChange,
            FLChange
        };

        #endregion
    }
}
