/*
 * Zero fuel mass load type. TypeId comes from the hash code of ELoadTypes.ZeroFuelMass, which the
 * base Type() casts back to ELoadTypes.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight.Entity.FlightLoad
{
    public class EZeroFuelMassType : ELoadType
    {
        #region IELoadType Members

        public override int TypeId
        {
            get { return ELoadTypes.ZeroFuelMass.GetHashCode(); }
        }

        public override string Name
        {
            get { return "Zero Fuel Mass"; }
        }

        #endregion
    }
}
