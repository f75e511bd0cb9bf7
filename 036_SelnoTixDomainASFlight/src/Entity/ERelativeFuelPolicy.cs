using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight.Entity
{
    /*
     * Class ERelativeFuelPolicy
     * This class is a special case of the EFuelPolicy class. The policy (policy attribute) is "relative", which
     * means the value of the policy properties is defined relatively to another (the reference).
     * Percentage of TLW is one possible kind of "relative" policy: its value (deviationMass) can be 10%.
    */
    public class ERelativeFuelPolicy : EFuelPolicy
    {
        /// <summary>
        /// Relative policy: the mass is an offset against a reference that this class does not
        /// hold. Mass and OffSet read and write the same field.
        /// </summary>
        private ASMass deviationMass;

        /*
         * Constructor
         * General purpose constructor.
        */
        public ERelativeFuelPolicy(FuelLoadPolicyType policy, ASMass value) : 
        base(policy)
        {
            deviationMass = value;
        } 

        /*
         * Property OffSet
         * For some policy, a percentage value (see "policy" attribute below) can be used. This getter is used
         * to retrieved this percentage.
        */
        public ASMass OffSet
        {
            set 
            {
                deviationMass = value;
            }
            get
            {
                return deviationMass;
            }
        } 

        public ASMass UpperBound
        {
            get;
            set;
        } 

        public override ASMass Mass
        {
            get
            {
                return OffSet;
            }
            set
            {
                OffSet = value;
            }
        }

        /// <summary>
        /// The clone carries only type, mass and company fuel; UpperBound, comment, time, minimum
        /// gain and next-leg settings are not copied.
        /// </summary>
        public override Object Clone()
        {
            ERelativeFuelPolicy toReturn = new ERelativeFuelPolicy(this.PolicyType, this.Mass);
            toReturn.CompanyFuel = this.CompanyFuel;

            return toReturn;
        }
    }
}
