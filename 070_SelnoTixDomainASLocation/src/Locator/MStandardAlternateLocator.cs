/*
 * Replaces MLocator's flag-based dispatch with type tests. Standard alternate defaults recurse on
 * their wrapped location, and user locations map to the legacy PPS directory. Shared locations map
 * to a shared data directory of their own account or, when none is given, of the default user's
 * account. Any other type throws NotImplementedException instead of an ASLocationException.
 */
using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation.Address;
using SelnoTix.Domain.ASLocation.Location;
using SelnoTix.Legacy;
using SelnoTix.Domain.ASLocation.Locator.GIS_Locators;
using SelnoTix.Utility.ASIoUtility;

namespace SelnoTix.Domain.ASLocation.Locator
{
    public class MStandardAlternateLocator: MGISLocator
    {
        override public IAddress ResolveLocation(ILocation location)
        {
            if (location is MStandardAlternateDefaultLocation)
            {
                MStandardAlternateDefaultLocation DefaultLocation = (MStandardAlternateDefaultLocation)location;
                // The recursion repeats these type tests on the wrapped location.
                return ResolveLocation(DefaultLocation.ActualLocation);
            }
            else if (location is MCurrentUserLocation)
            {
                // Any MCurrentUserLocation, including MStandardAlternateLocation, gets this same
                // directory; none of its fields are read.
                MLocalDirectoryAddress UserAddress = new MLocalDirectoryAddress(SelnoTix.Legacy.PPS2CBSettings.PPSDir);

                return UserAddress;
            }
            else if (location is MSharedCorporateLocation)
            {
                var SharedCorporateLocation = location as MSharedCorporateLocation;

                if (! (SharedCorporateLocation.Account is null))
                {
                    MLocalDirectoryAddress SharedAddress = new MLocalDirectoryAddress(((ASPath)global::ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(SharedCorporateLocation.Account)).Name);

                    return SharedAddress;
                }
                // in the case of no supplied account, we want to default to the local user account
                var account = global::ASConfiguration.EApplication.DefaultUserInstance.User.CurrentAccount;
                string sharedAccountFilePath = ((ASPath)global::ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(account)).Path;

                MLocalDirectoryAddress AlternateAddress = new MLocalDirectoryAddress(sharedAccountFilePath);

                return AlternateAddress;
            }
            // A null location fails every type test and throws NullReferenceException at GetType.
            throw new NotImplementedException(string.Format("Cant resolve location of type: {0}",location.GetType()));
        }
    }
}
