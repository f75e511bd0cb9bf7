using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight.Entity
{
    /*
     * Class Fuel Policy
     * A jobmanager specific class. It describes the policy in regard to fuel loading. A fuel policy is specified
     * by two major items:
     * - the policy itself
     * - the reference 
     * 
     * Note that future usage for other jobmanagers such as JAR oriented version may require polices to hold the
     * following attributes:
     * - fuel policy if the next flight has a delayed departure time AND if the next flight is different
     * - fuel policy if the next flight has a delayed departure time AND if the next flight is the same
     * - fuel policy if the next flight has a not delayed departure time
     * It is the responsabilty of the jmanClass to deal with the attributes. By default, these values shall be set to
     * the above-mentionned value. And therefore, the class shall also manage custom values and some mechanism of
     * resetting to the default value.
    */
    abstract public class EFuelPolicy : ICloneable, IEFuelPolicy
    {
        private FuelLoadPolicyType m_PolicyType;
        private string m_PolicyValueTime;
        private ASMass m_companyFuel;

        public abstract ASMass Mass { get; set; }

        public abstract Object Clone();

        protected EFuelPolicy(FuelLoadPolicyType policyType)
        {
            m_PolicyType = policyType;
            m_PolicyValueTime = null;
        }

        /*
        * Property PolicyType
        * Policy is one of the value defined in FuelLoadPolicyType. It is the default policy.
        */
        public FuelLoadPolicyType PolicyType 
        {     
            set    { m_PolicyType = value; } 
            get    { return m_PolicyType; }
        }

        /*
        * Property PolicyValueTime
        * It should hold the a string representation of time  value expected to be used when the
        * policy is time based. It can be null.
        */
        public string PolicyValueTime 
        { 
            set    { m_PolicyValueTime = value; } 
            get    { return m_PolicyValueTime; }
        }



        /// <summary>
        /// The minimum fuel gain over the remaining fuel after departure to indicate min
        /// fuel load case for an aircraft at a station.
        /// </summary>
        public int MinimumGainLoss
        {
            get;
            set;
        }

        /// <summary>
        /// Zero means not defined, so a real minimum of zero cannot be told apart from an unset
        /// one.
        /// </summary>
        public bool IsMinimumGainLossDefined()
        {
            if(MinimumGainLoss == 0)
            {
                return false;
            }

            return true;
        }

        public ASMass NextlegActualFuel
        {
            get;
            set;
        }

        public NextLegFuelPolicySettings NextLegFuelPolicy
        {
            get;
            set;
        }

        public ASMass CompanyFuel
        {
            get
            {
                return m_companyFuel;
            }
            set
            {
                m_companyFuel = value;
            }
        }

        /// <summary>
        /// Any next-leg policy other than None counts as defined. With None, a null or zero company
        /// fuel counts as undefined.
        /// </summary>
        public bool IsCompanyFuelDefined()
        {
            if (this.NextLegFuelPolicy == NextLegFuelPolicySettings.NotDefined)
            {
                if (this.CompanyFuel == null || CompanyFuel.IsZero())
                {
                    return false;
                }
            }

            return true;
        }

        public string Comment
        {
            get;
            set;
        }
    }
}
