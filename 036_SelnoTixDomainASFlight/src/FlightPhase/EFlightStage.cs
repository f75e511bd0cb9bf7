/*
 * Wraps a FlightStage value so it can be compared, hashed and converted implicitly to and from the
 * bare value, and adds static helpers that sort an IEFlightPhase's PhaseCode into takeoff, cruise
 * or landing groups. No code appears in more than one group, and a code outside all three lists
 * makes every helper return false.
 */
using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight.FlightPhase
{
    public class EFlightStage : IEFlightStage
    {
        private FlightStage m_Stage;
        public EFlightStage(FlightStage stage)
        {
            m_Stage = stage;
        }
        public FlightStage Stage
        {
            get
            {
                return m_Stage;
            }
            set
            {
                m_Stage = value;
            }
        }

        public bool Equals(IEFlightStage other)
        {
            return m_Stage == other.Stage;
        }

        /// <summary>
        /// A null argument goes to the base object comparison, which gives false for an existing
        /// instance; any argument that is not an EFlightStage throws instead of returning false.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj == null)
                return base.Equals(obj);

            if (!(obj is EFlightStage))
                throw new InvalidCastException("The 'obj' argument is not a FlightStage object.");

            return Equals(obj as IEFlightStage);
        }

        /// <summary>
        /// The hash is the enum's integer value, so two instances that are equal by stage hash
        /// alike.
        /// </summary>
        public override int GetHashCode()
        {
            return (int)m_Stage;
        }

        public static implicit operator FlightStage(EFlightStage instance)
        {
            return instance.m_Stage;
        }

        public static implicit operator EFlightStage(FlightStage instance)
        {
            return new EFlightStage(instance);
        }

        public static bool IsTakeoffPhase(IEFlightPhase phase)
        {
            return (phase.PhaseCode == FlightPhaseCode.TakeOffPhase
                || phase.PhaseCode == FlightPhaseCode.ClimbPhase
                || phase.PhaseCode == FlightPhaseCode.Initial_Climb_TO
                || phase.PhaseCode == FlightPhaseCode.Initial_Climb_TO_Climb2);
        }

        public static bool IsCruisePhase(IEFlightPhase phase)
        {
            return (phase.PhaseCode == FlightPhaseCode.Climb_TO_Cruise
                || phase.PhaseCode == FlightPhaseCode.CruiseClimbPhase
                || phase.PhaseCode == FlightPhaseCode.CruisePhase);
        }

        /// <summary>
        /// Besides descent and landing, this group also counts the go-around, touch-and-go and
        /// Initial_Climb_TT codes.
        /// </summary>
        public static bool IsLandingPhase(IEFlightPhase phase)
        {
            return (phase.PhaseCode == FlightPhaseCode.DescendPhase
                || phase.PhaseCode == FlightPhaseCode.LandingPhase
                || phase.PhaseCode == FlightPhaseCode.OnBlockPhase
                || phase.PhaseCode == FlightPhaseCode.Initial_Climb_TT
                || phase.PhaseCode == FlightPhaseCode.Go_Around
                || phase.PhaseCode == FlightPhaseCode.TouchAndGo);
        }
    }
}
