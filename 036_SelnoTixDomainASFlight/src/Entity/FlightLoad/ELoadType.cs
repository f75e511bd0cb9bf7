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
        /// Parses ToString(), which is the type name unless it is overridden. Enum.Parse throws if
        /// that name is not an ELoadTypes member.
        /// </summary>
        public ELoadTypes Type()
        {
            return (ELoadTypes)Enum.Parse(typeof(ELoadTypes), this.ToString());
        }
        #endregion
    }
}
