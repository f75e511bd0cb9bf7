using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using System;

namespace SelnoTix.Domain.ASFlight.Entity.FlightLoad
{
    /// <summary>
    /// Base class for designating type of load in load calculations
    /// </summary>
    public abstract class ELoadType : IELoadType
    {
        #region IELoadType Members

        public abstract int TypeId { get; }

        public abstract string Name { get; }

        /// <summary>
        /// Equality depends on the runtime type only, so all instances of one subclass are equal.
        /// GetHashCode agrees with this.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj == null || GetType() != obj.GetType())
            {
                return false;
            }

            return GetType() == obj.GetType();
        }

        public override int GetHashCode()
        {
            return GetType().GetHashCode();
        }

        /// <summary>
        /// The ELoadTypes member whose value is TypeId.
        /// </summary>
        public ELoadTypes Type()
        {
            return (ELoadTypes)TypeId;
        }
        #endregion
    }
}
