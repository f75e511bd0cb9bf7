/*
 * Payload load type. TypeId comes from the hash code of ELoadTypes.Payload, which the base Type()
 * casts back to ELoadTypes.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight.Entity.FlightLoad
{
    public class EPayloadType : ELoadType
    {
        #region IELoadType Members

        public override int TypeId
        {
            get { return ELoadTypes.Payload.GetHashCode(); }
        }

        public override string Name
        {
            get { return "Payload"; }
        }

        #endregion
    }
}
