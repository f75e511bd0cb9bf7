/*
 * Value fuel policy whose type is fixed to AMC_EXTERNAL and whose Value and Mass hold the company
 * fuel given to the constructor. It also carries a second policy through EmbeddedPolicy, which
 * this class never reads itself.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight.Entity
{
    public class ECompanyFuelPolicy : EValueFuelPolicy
    {
        private EFuelPolicy m_EmbeddedPolicy;

        public ECompanyFuelPolicy(ASMass companyFuel, EFuelPolicy additionalPolicy) :
            base(FuelLoadPolicyType.AMC_EXTERNAL, companyFuel)
        {
            m_EmbeddedPolicy = additionalPolicy;
        }

        public EFuelPolicy EmbeddedPolicy
        {
            get
            {
                return m_EmbeddedPolicy;
            }
            set
            {
                m_EmbeddedPolicy = value;
            }
        }
    }
}
