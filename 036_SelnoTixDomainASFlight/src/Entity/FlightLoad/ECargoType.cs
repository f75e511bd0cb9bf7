/*
 * Cargo load type. TypeId comes from the hash code of ELoadTypes.Cargo, which the base Type()
 * casts back to ELoadTypes.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight.Entity.FlightLoad
{
    public class ECargoType : ELoadType
    {
        #region IELoadType Members

        public override int TypeId
        {
            get { return ELoadTypes.Cargo.GetHashCode(); }
        }

        public override string Name
        {
            get { return "Cargo"; }
        }

        #endregion
    }
}
