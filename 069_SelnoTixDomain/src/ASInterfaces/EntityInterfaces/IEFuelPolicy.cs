/*
 * Declares a cloneable fuel-load policy made of a mass, a policy type and an optional company fuel
 * mass, with a check for whether that company fuel is defined.
 */
using System;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFuelPolicy : ICloneable
    {
        ASMass CompanyFuel { get; set; }
        /// <summary>
        /// Lets callers check CompanyFuel before they rely on it.
        /// </summary>
        bool IsCompanyFuelDefined();

        ASMass Mass { get; set; }

        FuelLoadPolicyType PolicyType { get; set; }
    }
}
