/*
 * Organises flight events into sequences of (phase, event) pairs grouped by flight stage.
 * EFlightEventSequenceBase supplies lookup by phase code and a validity check that requires every
 * phase listed by a subclass's getPossibleFlightPhases to appear in Sequence.
 * ESequencedEventSequence stores the pairs in a list and filters them by event type, and its
 * takeoff, cruise and landing subclasses differ only in the phase list they check.
 * ECompositeCruiseStageEventSequence and EFlightEventSequence hold other sequences and rebuild
 * their pair and event lists by concatenating their parts on every read. The phase-change and ramp
 * instant events that sequences carry are defined here as well.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASAviationCodes.ICAO;
using PhaseChangeEvent = SelnoTix.Domain.ASFlight.FlightEvent.EFlightPhaseChangeEvent;
using LandingSequence = SelnoTix.Domain.ASFlight.FlightEvent.ELandingStageEventSequence;
using SelnoTix.Domain.ASFlight.Entity.FlightSequence.FlightPhase;
using TakeoffSequence = SelnoTix.Domain.ASFlight.FlightEvent.ETakeoffEventSequence;
using CruiseSequence = SelnoTix.Domain.ASFlight.FlightEvent.ECruiseStageEventSequence;
using EFlightPhase = SelnoTix.Domain.ASFlight.Entity.FlightSequence.FlightPhase.EFlightPhase;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASFlight.Entity.FlightEvent;
using NavEvent = SelnoTix.Domain.ASFlight.FlightEvent.EFlightNavEvent;
using SelnoTix.Domain.ASFlight.FlightPhase;

namespace SelnoTix.Domain.ASFlight.FlightEvent
{
    #region Abstract base class
    /// <summary>
    /// Shared lookup and validation over the Sequence list each subclass provides. ContainsKey,
    /// GetValue and IsValid all scan that list linearly, so on subclasses whose Sequence builds a
    /// new list, every call rebuilds it first.
    /// </summary>
    public abstract class EFlightEventSequenceBase : IEFlightEventSequenceBase
    {
        public EFlightEventSequenceBase() { }

        /// <summary>
        /// The phases from getPossibleFlightPhases are treated as required: a takeoff sequence
        /// holding only climb and accelerate entries is invalid because its cruise phase is
        /// missing.
        /// </summary>
        public bool IsValid { get { return isValid(getPossibleFlightPhases()); } }

        /// <summary>
        /// Compares by phase code, so two distinct phase objects with the same code count as the
        /// same key.
        /// </summary>
        public bool ContainsKey(FlightPhaseCode phase)
        {
            foreach (IEFlightPhase f in Sequence.Select(item => item.Item1))
            {
                if (f.PhaseCode == phase) { return true; }
            }

            return false;
        }

        /// <summary>
        /// Returns the first pair whose phase code matches, or null when none does, so later pairs
        /// with a repeated phase are never returned.
        /// </summary>
        public Tuple<IEFlightPhase, IEFlightEvent> GetValue(FlightPhaseCode phase)
        {
            foreach (Tuple<IEFlightPhase, IEFlightEvent> sequence in Sequence)
            {
                if (sequence.Item1.PhaseCode == phase) { return sequence; }
            }

            return null;
        }

        /// <summary>
        /// An empty sequence is invalid whatever the phase list holds. Otherwise each listed phase
        /// is converted to its code and must be found by ContainsKey.
        /// </summary>
        protected virtual bool isValid(EFlightPhase[] validFlightPhases)
        {
            if (Sequence.Count == 0) { return false; }

            foreach (var phase in validFlightPhases)
            {
                if (!ContainsKey((FlightPhaseCode)phase)) { return false; }
            }

            return true;
        }

        #region Abstract members
        public abstract List<Tuple<IEFlightPhase, IEFlightEvent>> Sequence { get; set; }

        public abstract IEnumerable<IEFlightPhaseChangeEvent> PhaseEvents { get; }

        public abstract IEnumerable<IEFlightNavEvent> NavEvents { get; }

        protected abstract EFlightPhase[] getPossibleFlightPhases();
        #endregion
    }
    #endregion

    #region Cruise Stage Event Sequencing
    /// <summary>
    /// Cruise sequence made of several cruise-level sequences, whose pairs and events are presented
    /// as one in the order the levels were stored.
    /// </summary>
    public class ECompositeCruiseStageEventSequence : ECruiseStageEventSequence
    {
        #region Constructor(s)
        public ECompositeCruiseStageEventSequence()
        {
            m_CruiseLevels = new List<ECruiseStageEventSequence>();
        }

        /// <summary>
        /// Only the exact types ECompositeCruiseStageEventSequence and ECruiseStageEventSequence
        /// are taken in. Any other type, including further subclasses, leaves m_CruiseLevels null,
        /// and the getters then return empty results.
        /// </summary>
        public ECompositeCruiseStageEventSequence(EFlightEventSequenceBase newSequence)
        {
            if (newSequence.GetType() == typeof(ECompositeCruiseStageEventSequence))
            {
                ECompositeCruiseStageEventSequence sequence = newSequence as ECompositeCruiseStageEventSequence;
                // The other composite's level list object is reused rather than copied, so both
                // composites see the same list.
                m_CruiseLevels = sequence.m_CruiseLevels;
            }
            else if (newSequence.GetType() == typeof(ECruiseStageEventSequence))
            {
                m_CruiseLevels = new List<ECruiseStageEventSequence>();
                m_CruiseLevels.Add(newSequence as ECruiseStageEventSequence);
            }
        }
        #endregion

        #region Custom Getter/Setters
        public override IEnumerable<IEFlightPhaseChangeEvent> PhaseEvents
        {
            get {
                List<PhaseChangeEvent> phases = new List<PhaseChangeEvent>();
                if (m_CruiseLevels != null)
                {
                    foreach (ECruiseStageEventSequence cruise in m_CruiseLevels)
                    {
                        // OfType keeps only EFlightPhaseChangeEvent instances, so other
                        // implementations of the interface are dropped; a new list is built on
                        // every read.
                        phases.AddRange(cruise.PhaseEvents.OfType<PhaseChangeEvent>());
                    }
                }
                return phases.AsEnumerable(); 
            }
        }

        public override IEnumerable<IEFlightNavEvent> NavEvents
        {
            get {
                // Built like PhaseEvents, keeping only EFlightNavEvent instances from each level
                // in stored order.
                List<NavEvent> nav = new List<NavEvent>();
                if (m_CruiseLevels != null)
                {
                    foreach (ECruiseStageEventSequence cruise in m_CruiseLevels)
                    {
                        nav.AddRange(cruise.NavEvents.OfType<NavEvent>());
                    }
                }
                return nav.AsEnumerable();
            }
        }

        public override List<Tuple<IEFlightPhase, IEFlightEvent>> Sequence
        {
            get {
                // Each read returns a new list, so adding to or clearing the result does not
                // change any cruise level's own pairs.
                List<Tuple<IEFlightPhase, IEFlightEvent>> sequence = new List<Tuple<IEFlightPhase, IEFlightEvent>>();
                if (m_CruiseLevels != null)
                {
                    foreach (ECruiseStageEventSequence cruise in m_CruiseLevels)
                    {
                        sequence.AddRange(cruise.Sequence);
                    }
                }
                return sequence;
            }
        }
        #endregion

        #region Fields
        /// <summary>
        /// Null when the constructor was given an unsupported sequence type; every getter here
        /// checks for that.
        /// </summary>
        private List<ECruiseStageEventSequence> m_CruiseLevels;
        #endregion
    }

    /// <summary>
    /// Cruise stage specialization of the flight event sequence. This will control the possible flight phases that exist within this state.
    /// </summary>
    public class ECruiseStageEventSequence : ESequencedEventSequence
    {
        #region Constructor(s)
        public ECruiseStageEventSequence()
            : base() { }
        #endregion

        #region Static event check members
        /// <summary>
        /// The same static array is returned for every instance, so these three phases are what
        /// IsValid requires of each cruise sequence.
        /// </summary>
        private static EFlightPhase[] s_PossibleFlightPhases = new EFlightPhase[]
        {
                new EFlightPhase(FlightPhaseCode.TOPOFDESCENT),
                new EFlightPhase(FlightPhaseCode.DescendPhase),
                new EFlightPhase(FlightPhaseCode.DIVERT)
        };
        #endregion

        protected override EFlightPhase[] getPossibleFlightPhases()
        {
            return s_PossibleFlightPhases;
        }
    }
    #endregion

    /// <summary>
    /// This class is used to implement a full flight sequence
    /// </summary>
    public class EFlightEventSequence : EFlightEventSequenceBase
    {
        #region Constructor(s)
        /// <summary>
        /// All three stages start null. The event getters skip null stages, while Sequence expects
        /// all three to be present.
        /// </summary>
        public EFlightEventSequence()
            : base()
        {
            m_Takeoff = null;
            m_Cruise = null;
            m_Landing = null;
        }
        #endregion

        #region Custom Getter/Setters
        public override IEnumerable<IEFlightPhaseChangeEvent> PhaseEvents
        {
            get
            {
                // Concatenates phase-change events from takeoff, cruise and landing in that order,
                // skipping any stage that is null.
                List<PhaseChangeEvent> phases = new List<PhaseChangeEvent>();
                if (m_Takeoff != null)
                {
                    phases.AddRange(m_Takeoff.PhaseEvents.OfType<PhaseChangeEvent>());
                }
                if (m_Cruise != null)
                {
                    phases.AddRange(m_Cruise.PhaseEvents.OfType<PhaseChangeEvent>());
                }
                if (m_Landing != null)
                {
                    phases.AddRange(m_Landing.PhaseEvents.OfType<PhaseChangeEvent>());
                }
                return phases.AsEnumerable();
            }
        }

        public override IEnumerable<IEFlightNavEvent> NavEvents
        {
            get
            {
                List<NavEvent> nav = new List<NavEvent>();
                if (m_Takeoff != null)
                {
                    nav.AddRange(m_Takeoff.NavEvents.OfType<NavEvent>());
                }
                if (m_Cruise != null)
                {
                    nav.AddRange(m_Cruise.NavEvents.OfType<NavEvent>());
                }
                if (m_Landing != null)
                {
                    nav.AddRange(m_Landing.NavEvents.OfType<NavEvent>());
                }
                return nav.AsEnumerable();
            }
        }

        public override List<Tuple<IEFlightPhase, IEFlightEvent>> Sequence
        {
            get
            {
                // Pairs are concatenated takeoff first, then cruise, then landing, into a new list
                // on each read.
                List<Tuple<IEFlightPhase, IEFlightEvent>> sequence = new List<Tuple<IEFlightPhase, IEFlightEvent>>();
                sequence.AddRange(m_Takeoff.Sequence);
                sequence.AddRange(m_Cruise.Sequence);
                sequence.AddRange(m_Landing.Sequence);
                return sequence;
            }
            set
            {
                m_Takeoff.Sequence.Clear();
                m_Cruise.Sequence.Clear();
                m_Landing.Sequence.Clear();

                // Each pair is routed to the first stage, checked in takeoff, cruise, landing
                // order, whose EFlightStage check accepts its phase. A pair accepted by none of
                // them is dropped. The pair is copied into a new tuple holding the same phase and
                // event.
                foreach (Tuple<IEFlightPhase, IEFlightEvent> sequencedItem in value)
                {
                    if (EFlightStage.IsTakeoffPhase(sequencedItem.Item1))
                    {
                        m_Takeoff.Sequence.Add(new Tuple<IEFlightPhase, IEFlightEvent>(sequencedItem.Item1, sequencedItem.Item2));
                    }
                    else if (EFlightStage.IsCruisePhase(sequencedItem.Item1))
                    {
                        m_Cruise.Sequence.Add(new Tuple<IEFlightPhase, IEFlightEvent>(sequencedItem.Item1, sequencedItem.Item2));
                    }
                    else if (EFlightStage.IsLandingPhase(sequencedItem.Item1))
                    {
                        m_Landing.Sequence.Add(new Tuple<IEFlightPhase, IEFlightEvent>(sequencedItem.Item1, sequencedItem.Item2));
                    }
                }
            }
        }

        public TakeoffSequence TakeoffSequence { get { return m_Takeoff; } }
        public ECompositeCruiseStageEventSequence CruiseSequence { get { return m_Cruise; } }
        public LandingSequence LandingSequence { get { return m_Landing; } }
        #endregion

        #region Static event check members
        /// <summary>
        /// The union of the takeoff, cruise and landing phase lists: nine phases in the same order.
        /// IsValid on a whole flight therefore requires every phase of every stage.
        /// </summary>
        private static EFlightPhase[] s_PossibleFlightPhases = new EFlightPhase[]
        {
                new EFlightPhase(FlightPhaseCode.ClimbPhase),
                new EFlightPhase(FlightPhaseCode.ACCELERATE),
                new EFlightPhase(FlightPhaseCode.CruisePhase),
                new EFlightPhase(FlightPhaseCode.TOPOFDESCENT),
                new EFlightPhase(FlightPhaseCode.DescendPhase),
                new EFlightPhase(FlightPhaseCode.DIVERT),
                new EFlightPhase(FlightPhaseCode.DECELERATE),
                new EFlightPhase(FlightPhaseCode.APPROACH),
                new EFlightPhase(FlightPhaseCode.DIRECTTO),
        };
        #endregion

        #region Fields
        private TakeoffSequence m_Takeoff;
        private ECompositeCruiseStageEventSequence m_Cruise;
        private LandingSequence m_Landing;
        #endregion

        protected override EFlightPhase[] getPossibleFlightPhases()
        {
            return s_PossibleFlightPhases;
        }
    }

    /// <summary>
    /// Landing stage specialization of the flight event sequence. This will contol the possible flight phases that exist within this state.
    /// </summary>
    public class ELandingStageEventSequence : ESequencedEventSequence
    {
        #region Constructor(s)
        public ELandingStageEventSequence()
            : base() { }
        #endregion

        #region Static event check members
        /// <summary>
        /// A landing sequence is valid only when the decelerate, approach and direct-to phases all
        /// appear.
        /// </summary>
        private static EFlightPhase[] s_PossibleFlightPhases = new EFlightPhase[]
        {
                new EFlightPhase(FlightPhaseCode.DECELERATE),
                new EFlightPhase(FlightPhaseCode.APPROACH),
                new EFlightPhase(FlightPhaseCode.DIRECTTO),
        };
        #endregion

        protected override EFlightPhase[] getPossibleFlightPhases()
        {
            return s_PossibleFlightPhases;
        }
    }

    #region Sequenced Event Sequencing
    /// <summary>
    /// This class implements the notion of a single sequence of flight events linked by their phase, 
    /// such as a leg event by the departure phase.
    /// </summary>
    public abstract class ESequencedEventSequence : EFlightEventSequenceBase
    {
        #region Constructors
        protected ESequencedEventSequence()
        {
            // Starts with an empty list, so Sequence is not null unless the setter assigns null.
            m_Sequence = new List<Tuple<IEFlightPhase, IEFlightEvent>>();
        }
        #endregion

        #region Custom Getter/Setters
        public override IEnumerable<IEFlightPhaseChangeEvent> PhaseEvents
        {
            get
            {
                // Filters the stored pairs by the concrete event class, so only
                // EFlightPhaseChangeEvent instances and their subclasses are returned.
                return getEvents<PhaseChangeEvent>();
            }
        }

        public override IEnumerable<IEFlightNavEvent> NavEvents
        {
            get
            {
                return getEvents<NavEvent>();
            }
        }

        public override List<Tuple<IEFlightPhase, IEFlightEvent>> Sequence
        {
            get {
                return m_Sequence;
            }
            set {
                // Stores the caller's list itself, not a copy, so later changes made through
                // either reference are shared.
                m_Sequence = value;
            } 
        }
        #endregion
        
        /// <summary>
        /// This method will get the event matched via phase and return it.
        /// </summary>
        /// <param name="phase">The phase that represents the event(s) of interest.</param>
        public IEFlightEvent GetEvent(EFlightPhase phase)
        {
            foreach (Tuple<IEFlightPhase, IEFlightEvent> eventSequence in m_Sequence)
            {
                // Compares phase codes rather than phase objects, so any phase instance with the
                // same code matches. The first matching entry wins, and null means there was no
                // match.
                if (eventSequence.Item1.PhaseCode == phase.PhaseCode) { return eventSequence.Item2; }
            }

            return null;
        }

        /// <summary>
        /// This method will add a new phase and corresponding event to the flight event sequence.
        /// If a position to insert the phase/event is specified a shift will be made to accomodate.
        /// </summary>
        /// <param name="phase">The phase to be added to the class.</param>
        /// <param name="eventItem">The event that is associated with the phase.</param>
        /// <param name="nInsertAtIdx">The position to be inserted in the sequence.</param>
        public bool Add(IEFlightPhase phase, IEFlightEvent eventItem, int nInsertAtIdx = -1)
        {
            // Only a pair where both parts are null is refused; a phase with a null event, or an
            // event with a null phase, is stored.
            if(phase == null && eventItem == null) { return false; }

            // An index that is negative or not less than Count appends. With three entries, index
            // 1 inserts before the old second entry and shifts it and the third up by one, while
            // index 3 or 5 appends as the fourth entry.
            if(nInsertAtIdx < 0 || nInsertAtIdx >= m_Sequence.Count) { m_Sequence.Add(new Tuple<IEFlightPhase, IEFlightEvent>(phase, eventItem)); }
            else { m_Sequence.Insert(nInsertAtIdx, new Tuple<IEFlightPhase, IEFlightEvent>(phase, eventItem)); }

            return true;
        }

        public virtual IEnumerable<T> getEvents<T>() where T : EFlightEvent
        {
            List<T> events = new List<T>();
            if (m_Sequence != null)
            {
                // The foreach casts each event to EFlightEvent. Null events pass that cast and are
                // skipped by the check below.
                foreach (EFlightEvent sequencedEvent in m_Sequence.Select(sequence => sequence.Item2))
                {
                    // IsInstanceOfType accepts T and its subclasses, so asking for EFlightEvent
                    // returns every non-null event. The result is a new list, so callers cannot
                    // alter the sequence through it.
                    if (sequencedEvent != null && typeof(T).IsInstanceOfType(sequencedEvent))
                        events.Add(sequencedEvent as T);
                }
            }

            return events.AsEnumerable();
        }

        #region Fields
        private List<Tuple<IEFlightPhase, IEFlightEvent>> m_Sequence;
        #endregion
    }

    public class ETakeoffEventSequence : ESequencedEventSequence
    {
        #region Constructor(s)
        public ETakeoffEventSequence()
            : base() { }
        #endregion

        #region Static event check members
        /// <summary>
        /// The same static array is returned for every instance, so a takeoff sequence is valid
        /// only when the climb, accelerate and cruise phases are all present.
        /// </summary>
        private static EFlightPhase[] s_PossibleFlightPhases = new EFlightPhase[]
        {
                new EFlightPhase(FlightPhaseCode.ClimbPhase),
                new EFlightPhase(FlightPhaseCode.ACCELERATE),
                new EFlightPhase(FlightPhaseCode.CruisePhase)
        };
        #endregion

        protected override EFlightPhase[] getPossibleFlightPhases()
        {
            return s_PossibleFlightPhases;
        }
    }
    #endregion

    #region Flight Event Sequencing

    #region Event Instance Handler: Base Class, Derived Event Classes
    /// <summary>
    /// This class defines a single arc within a traced flight. Its defining characteristics are:
    ///     1. A starting event
    ///     2. A resulting event from the starting event
    ///     3. Characteristics defining the parameters of the event
    /// </summary>
    public class EFlightPhaseChangeEvent : EFlightInstantEvent, IEFlightPhaseChangeEvent
    {
        #region Constructor(s)
        /// <summary>
        /// This constructor will define an event stemming from the definition of two instant events, in which the resulting event will be used to 
        /// generate event parameters.
        /// </summary>
        /// <param name="previousEvent">The event at which this event will emanate from.</param>
        /// <param name="nextEvent">The resulting event form the transition.</param>
        public EFlightPhaseChangeEvent(EFlightInstantEvent previousEvent, EFlightInstantEvent nextEvent) : base(nextEvent.EntryTime, nextEvent.Position, 
                                                                                                                nextEvent.EntryFuelState, nextEvent.ProcValue, nextEvent.Phase)
        {
            // Time, position, fuel, procedure and phase all come from nextEvent; previousEvent
            // contributes only its phase, kept as PreviousPhase.
            m_CurrentPhase = nextEvent.Phase;
            m_PreviousPhase = previousEvent.Phase;
        }

        protected EFlightPhaseChangeEvent(DateTime eventTime, ASSphereCoord3D<double, int> position, EFuelState fuelState, 
                                          EFlightPhase currentPhase, EFlightPhase previousPhase,
                                          FlightEventProcedure proc = FlightEventProcedure.NotApplicable) : base(eventTime, position, fuelState, proc, currentPhase)
        {
            // Procedure defaults to NotApplicable when omitted, and currentPhase goes both to the
            // base constructor and to m_CurrentPhase.
            m_CurrentPhase = currentPhase;
            m_PreviousPhase = previousPhase;
        }
        #endregion

        #region Custom Getter/Setters
        /// <summary>
        /// Backed by m_CurrentPhase; setting it leaves PreviousPhase as it was.
        /// </summary>
        public override IEFlightPhase Phase
        {
            get
            {
                return m_CurrentPhase;
            }
            set
            {
                m_CurrentPhase = value;
            }
        }

        public IEFlightPhase PreviousPhase
        {
            get { return m_PreviousPhase; }
        }
        #endregion

        #region Fields
        private IEFlightPhase m_CurrentPhase;
        private IEFlightPhase m_PreviousPhase;
        #endregion
    }
    #endregion

    #region Flight Leg Events
    /// <summary>
    /// This class defines an OPD flight ramp event.
    /// </summary>
    public class EFlightRampEvent : EFlightInstantEvent, IEFlightRampEvent
    {
        #region Constructor(s)
        /// <summary>
        /// A ramp event is always recorded as an airport departure in the ramp phase, whatever the
        /// caller's state.
        /// </summary>
        public EFlightRampEvent(DateTime eventTime, ASSphereCoord3D<double, int> rampPosition, EFuelState rampFuelState,
                                ICAOAirport airportID) : base(eventTime, rampPosition, rampFuelState,
                                FlightEventProcedure.AIRPORT_DEPARTURE, new SelnoTix.Domain.ASFlight.Entity.FlightSequence.FlightPhase.EFlightPhase(FlightPhaseCode.RampPhase))
        {
            // The airport is kept apart from the base event data and can be replaced later through
            // Departure.
            m_DepartureAirport = airportID;
        }
        #endregion

        #region Custom Getter/Setters
        public ICAOAirport Departure
        {
            get { return m_DepartureAirport; }
            set { m_DepartureAirport = value; }
        }
        #endregion

        #region Fields
        private ICAOAirport m_DepartureAirport;
        #endregion
    }
    #endregion
    #endregion
}
