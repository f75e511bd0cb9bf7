/*
 * Fuel policy holding one absolute mass, exposed both as Value and, for the EFuelPolicy contract,
 * as Mass; both read and write the same field.
 */
using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight.Entity
{
    public class EValueFuelPolicy : EFuelPolicy
    {
        private ASMass m_Value = ASMass.Create<Pound>(0);

        public EValueFuelPolicy(FuelLoadPolicyType policy, ASMass value) : base(policy)
        {
            m_Value = value;
        }

        public override Object Clone()
        {
            // The copy carries only the type, mass and company fuel. Comment, MinimumGainLoss,
            // NextLegFuelPolicy, NextlegActualFuel and PolicyValueTime take their defaults on it.
            EValueFuelPolicy toReturn = new EValueFuelPolicy(this.PolicyType, this.Mass);
            toReturn.CompanyFuel = this.CompanyFuel;

            return toReturn;
        }

        public ASMass Value
        {
            get
            {
                return m_Value;
            }
            set
            {
                m_Value = value;
            }
        }

        public override ASMass Mass
        {
            get
            {
                return Value;
            }
            set
            {
                Value = value;
            }
        }
    }
}
