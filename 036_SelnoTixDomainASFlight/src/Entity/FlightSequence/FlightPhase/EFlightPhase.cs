/*
 * Models a flight phase as a mutable wrapper around a FlightPhaseCode, with equality and hashing
 * based on that code and implicit conversions in both directions. A static table lists, for each
 * phase, the phases that may come before it and those that may follow it. IsBefore walks the
 * predecessor lists recursively to decide whether a given phase lies earlier in a flight. Next
 * ignores the table and simply steps to the next numeric code.
 */
using SelnoTix.Utility.ASGeometry;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System;
using System.Linq;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSequence.FlightPhase
{
    public class EFlightPhase : IEquatable<IEFlightPhase>, IEFlightPhase
    {
        private FlightPhaseCode m_FlightPhase;

        public EFlightPhase(FlightPhaseCode currentFlightPhase)
        {
            m_FlightPhase = currentFlightPhase;
        }

        public bool Equals(IEFlightPhase other)
        {
            // Only phase codes are compared, so any IEFlightPhase implementation with the same
            // code counts as equal.
            return m_FlightPhase == other.PhaseCode;
        }

        public override bool Equals(object obj)
        {
            // A null argument falls through to object.Equals, which returns false for null.
            if (obj == null)
            {
                return base.Equals(obj);
            }
            // Any non-EFlightPhase argument returns false. Collections that
            // compare mixed types see such values as unequal.
            if (!(obj is EFlightPhase))
            {
                return false;
            }
            else
            {
                return Equals(obj as EFlightPhase);
            }
        }

        /// <summary>
        /// Changing PhaseCode changes this hash, so an instance should not be modified while it is
        /// a dictionary key or a member of a hash set.
        /// </summary>
        public override int GetHashCode()
        {
            return (int)m_FlightPhase;
        }
        

        /// <summary>
        /// Adds one to the enum value, following the numeric order of FlightPhaseCode rather than
        /// the transition table.
        /// </summary>
        public IEFlightPhase Next()
        {
            return new EFlightPhase(m_FlightPhase+1);
        }
        
        /// <summary>
        /// Each row holds a phase, then the phases that may come directly before it, then those
        /// that may come after; PreDeparture has no predecessors and Parking has no successors.
        /// </summary>
        private static Tuple<FlightPhaseCode, FlightPhaseCode[],FlightPhaseCode[]>[] s_FlightPhases = new Tuple<FlightPhaseCode, FlightPhaseCode[], FlightPhaseCode[]>[]{
            new Tuple<FlightPhaseCode, FlightPhaseCode[], FlightPhaseCode[]>(FlightPhaseCode.PreDeparture, new FlightPhaseCode[]{}, new FlightPhaseCode[]{FlightPhaseCode.Taxiing}),
            new Tuple<FlightPhaseCode, FlightPhaseCode[], FlightPhaseCode[]>(FlightPhaseCode.Taxiing, new FlightPhaseCode[]{FlightPhaseCode.PreDeparture}, new FlightPhaseCode[]{FlightPhaseCode.TakeOffPhase}),
            new Tuple<FlightPhaseCode, FlightPhaseCode[], FlightPhaseCode[]>(FlightPhaseCode.TakeOffPhase, new FlightPhaseCode[]{FlightPhaseCode.Taxiing}, new FlightPhaseCode[]{FlightPhaseCode.CruisePhase, FlightPhaseCode.ClimbPhase, FlightPhaseCode.DIVERT, FlightPhaseCode.DescendPhase}),
            new Tuple<FlightPhaseCode, FlightPhaseCode[], FlightPhaseCode[]>(FlightPhaseCode.CruisePhase, new FlightPhaseCode[]{FlightPhaseCode.TakeOffPhase, FlightPhaseCode.ClimbPhase, FlightPhaseCode.DIVERT}, new FlightPhaseCode[]{FlightPhaseCode.DescendPhase, FlightPhaseCode.ClimbPhase, FlightPhaseCode.DIVERT}),
            new Tuple<FlightPhaseCode, FlightPhaseCode[], FlightPhaseCode[]>(FlightPhaseCode.ClimbPhase, new FlightPhaseCode[]{FlightPhaseCode.TakeOffPhase, FlightPhaseCode.CruisePhase, FlightPhaseCode.DIVERT}, new FlightPhaseCode[]{FlightPhaseCode.CruisePhase, FlightPhaseCode.DIVERT, FlightPhaseCode.DescendPhase}),
            new Tuple<FlightPhaseCode, FlightPhaseCode[], FlightPhaseCode[]>(FlightPhaseCode.DIVERT, new FlightPhaseCode[]{FlightPhaseCode.TakeOffPhase, FlightPhaseCode.CruisePhase, FlightPhaseCode.ClimbPhase}, new FlightPhaseCode[]{FlightPhaseCode.CruisePhase, FlightPhaseCode.ClimbPhase, FlightPhaseCode.DescendPhase}),
            new Tuple<FlightPhaseCode, FlightPhaseCode[], FlightPhaseCode[]>(FlightPhaseCode.DescendPhase, new FlightPhaseCode[]{FlightPhaseCode.TakeOffPhase, FlightPhaseCode.ClimbPhase, FlightPhaseCode.DIVERT, FlightPhaseCode.CruisePhase}, new FlightPhaseCode[]{FlightPhaseCode.LandingPhase}),
            new Tuple<FlightPhaseCode, FlightPhaseCode[], FlightPhaseCode[]>(FlightPhaseCode.LandingPhase, new FlightPhaseCode[]{FlightPhaseCode.DescendPhase}, new FlightPhaseCode[]{FlightPhaseCode.Parking}),
            new Tuple<FlightPhaseCode, FlightPhaseCode[], FlightPhaseCode[]>(FlightPhaseCode.Parking, new FlightPhaseCode[]{FlightPhaseCode.LandingPhase}, new FlightPhaseCode[]{}),
        };


        public FlightPhaseCode PhaseCode {
            get { return m_FlightPhase; }
            set { m_FlightPhase = value; }
        }

        /// <summary>
        /// Returns true when the argument lies in this phase's predecessor chain, e.g.
        /// Taxiing.IsBefore(PreDeparture) is true because PreDeparture is listed directly before
        /// Taxiing. A phase missing from the table, the same phase, or PreDeparture with its empty
        /// list all give false.
        /// </summary>
        public bool IsBefore(IEFlightPhase flightPhase)
        {
            var entry = s_FlightPhases.FirstOrDefault(p => p.Item1 == m_FlightPhase);
            if (entry == null)
                return false;
            if (flightPhase.PhaseCode == PhaseCode || entry.Item2.Count() == 0)
                return false;
            var nextPhase = new System.Collections.Generic.List<FlightPhaseCode>();
            foreach(var r in entry.Item2) { nextPhase.Add(r); }
            if (nextPhase.Contains(flightPhase.PhaseCode))
                return true;
            // Recursion only follows predecessors with a lower code than this phase, which stops
            // endless loops between phases that list each other, such as CruisePhase and
            // ClimbPhase.
            foreach (var phase in entry.Item2)
            {
                if (phase < m_FlightPhase && new EFlightPhase(phase).IsBefore(flightPhase))
                    return true;
            }
            return false;
        }

        public static implicit operator FlightPhaseCode(EFlightPhase instance)
        {
            return instance.m_FlightPhase;
        }

        public static implicit operator EFlightPhase(FlightPhaseCode instance)
        {
            return new EFlightPhase(instance);
        }
    }
}
