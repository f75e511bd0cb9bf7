/*
 * Wraps one StageType value in a mutable object; enum values convert implicitly into new
 * instances, and the equality operators compare held stages rather than references.
 */
using System;

namespace SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status
{

    /// <summary>
    /// Class that indicates whether EATC has been did 
    /// by the Customer or not.
    /// </summary>
    public class EATCStage
    {

        public enum StageType {
            Pending,
            NotSent,
            Sent,
            Replied
        }

        /// <summary>
        /// These let callers write EATCStage.Sent rather than EATCStage.StageType.Sent and assign
        /// it straight to an EATCStage.
        /// </summary>
        public const StageType Pending = StageType.Pending;
        public const StageType NotSent = StageType.NotSent;
        public const StageType Sent = StageType.Sent;
        public const StageType Replied = StageType.Replied;


        private StageType m_Stage;
        

        /// <summary>
        /// Without an argument the stage is NotSent, not Pending, although Pending is the enum's
        /// zero value.
        /// </summary>
        public EATCStage(StageType stage = StageType.NotSent)
        {
            this.m_Stage = stage;
        }
        public StageType Stage
        {
            get => this.m_Stage;
            set => this.m_Stage = value;
        }

        #region Casting Operators

        public static implicit operator EATCStage(StageType stage)
            => new EATCStage(stage);

        #endregion

        #region Boolean Operators

        /// <summary>
        /// Two nulls are equal and one null is unequal; the is-null checks do not call this
        /// operator again.
        /// </summary>
        public static bool operator ==(EATCStage first, EATCStage other)
        {
            if (other is null)
            {
                if (first is null)
                    return true;

                return false;
            }
            else if (first is null)
            {
                return false;
            }

            return first.m_Stage == other.m_Stage;
        }

        public static bool operator !=(EATCStage first, EATCStage other)
            => !(first == other);

        #endregion

    }

}
