/*
 * Read-only view of a user license, its owner and the limits it grants.
 */
using SelnoTix.Utility.ASUnits.ASMass;

namespace ASInterfaces.UserInterfaces
{
    public interface IUserLicense
    {
        bool IsValid { get; }
        /// <summary>
        /// The global:: prefix pins resolution to this namespace's IUser.
        /// </summary>
        global::ASInterfaces.UserInterfaces.IUser LicenseOwner { get; }
        ILicensedModules LicensedModules { get; }
        bool PriceModule { get; }
        ASMass MaxAircraftWeight { get; }
        string AreaCodes { get; }
    }
}
