/*
 * Pairs users with licenses. ELicensedUser wraps an existing EUser together with an EUserLicense
 * and is valid only when both parts are. EUserLicense holds the owner, licensed modules,
 * price-module flag, maximum aircraft weight and area codes, with getters only.
 */
using System;
using ASInterfaces.UserInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.Configurations.Entity.Users
{
    public class ELicensedUser : Domain.Users.EUser
    {
        EUserLicense m_License;

        /// <summary>
        /// Leaves m_License null. IsValid then returns false if base.IsValid is false, and throws
        /// NullReferenceException if it is true; UserLicense returns null.
        /// </summary>
        internal ELicensedUser()
        {
        }

        internal ELicensedUser(Domain.Users.EUser user, EUserLicense license)
            : base(user)
        {
            m_License = license;
        }

        /// <summary>
        /// The keyword new hides the base IsValid rather than overriding it, so a caller holding an
        /// EUser reference gets only the base check.
        /// </summary>
        public new Boolean IsValid { get { return base.IsValid && m_License.IsValid; } }

        public override IUserLicense UserLicense { get { return m_License; } }
    }

    public class EUserLicense : IUserLicense
    {
        IUser m_Owner;
        ILicensedModules m_LicensedModuleRules;
        bool m_PriceModule;
        ASMass m_AirCraftMaxWeight;
        string m_Regions;

        internal EUserLicense()
        {
        }

        internal EUserLicense(IUser licenseOwner, ILicensedModules licensedModuleRules, bool priceModule, ASMass acMaxWeight, string regions)
        {
            m_Owner = licenseOwner;
            m_LicensedModuleRules = licensedModuleRules;
            m_PriceModule = priceModule;
            m_AirCraftMaxWeight = acMaxWeight;
            m_Regions = regions;
        }

        /// <summary>
        /// Always true, so an ELicensedUser's validity rests on its user part alone.
        /// </summary>
        public Boolean IsValid { get { return true; } }

        public IUser LicenseOwner { get { return m_Owner; } }

        public ILicensedModules LicensedModules { get { return m_LicensedModuleRules; } }

        public Boolean PriceModule { get { return m_PriceModule; } }

        public ASMass MaxAircraftWeight { get { return m_AirCraftMaxWeight; } }

        public string AreaCodes
        {
            get
            {
                return m_Regions;
            }
        }
    }
}
