/*
 * Builds a fuel policy from its type. Relative types get an ERelativeFuelPolicy, absolute ones get
 * an EValueFuelPolicy, and the shared settings are then copied onto whichever was made. Optional
 * arguments default to no next-leg policy, no upper bound, a gain/loss of zero (which
 * IsMinimumGainLossDefined treats as undefined), an empty comment and no time value.
 */
using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASFlight.Entity
{
    public class EFuelPolicyFactory
    {
        public static EFuelPolicy CreateFuelPolicy(FuelLoadPolicyType type, ASMass massValue, ASMass companyFUel, NextLegFuelPolicySettings nextLegFuelPolicy=NextLegFuelPolicySettings.NotDefined, ASMass extrafuelUpperBound=null, 
            int minimumGainLoss = 0, string comment = "", string massValueTime = null)
        {
            EFuelPolicy fuelPolicy = null;
            if (type == FuelLoadPolicyType.NONE)
            {
                // NONE ignores massValue and gets a fresh ASMass.Create() as its offset.
                fuelPolicy = new ERelativeFuelPolicy(type, ASMass.Create());
            }
            else if (type == FuelLoadPolicyType.TLW_PERCENT || type == FuelLoadPolicyType.ExtraFuelAtDestinationPolicy)
            {
                // Only these two types receive extrafuelUpperBound; for every other type the
                // argument is dropped.
                fuelPolicy = new ERelativeFuelPolicy(type, massValue)
                {
                    UpperBound = extrafuelUpperBound
                };
            }
            else if (type == FuelLoadPolicyType.EXTERNAL || type == FuelLoadPolicyType.MinimumRequiredPolicy || type == FuelLoadPolicyType.ALT2 || type == FuelLoadPolicyType.KEEP || type == FuelLoadPolicyType.AMC_EXTERNAL)
            {
                fuelPolicy = new EValueFuelPolicy(type, massValue);
            }
            else
            {
                // Any type not listed above throws, so a new FuelLoadPolicyType member needs a
                // branch here.
                throw new Exception();
            }
            fuelPolicy.MinimumGainLoss = minimumGainLoss;
            fuelPolicy.CompanyFuel = companyFUel;
            fuelPolicy.Comment = comment;
            fuelPolicy.PolicyValueTime = massValueTime;
            fuelPolicy.NextLegFuelPolicy = nextLegFuelPolicy;
            return fuelPolicy;
        }
    }
}
