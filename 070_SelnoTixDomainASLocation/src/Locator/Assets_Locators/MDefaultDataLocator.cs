/*
 * Resolves data files for the many locators that inherit it. User locations go to the default
 * user's data directory for the FuelStatistics type, and shared locations go to the account's
 * shared data directory, both as local directory addresses. It is reached through
 * MLocator.ResolveLocation, and global locations throw. No subclass in this code overrides these
 * methods, so all of them get the same directories.
 */
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASLocation.Address;
using SelnoTix.Domain.ASLocation.Location;
using SelnoTix.Utility.ASIoUtility;
using System;
using System.Linq;

namespace SelnoTix.Domain.ASLocation.Locator.Assets_Locators
{
    public class MDefaultDataLocator : MLocator
    {
        public override bool SupportsDefaultLocation
        {
            get
            {
                return true;
            }
        }

        public override bool SupportsSequencedLocation
        {
            get
            {
                return false;
            }
        }

        public override bool SupportsUserLocation
        {
            get
            {
                return true;
            }
        }

        public override bool SupportsSharedCorporateLocation
        {
            get
            {
                return true;
            }
        }

        public override bool SupportsGlobalLocation
        {
            get
            {
                return false;
            }
        }

        protected override IAddress resolveGlobalLocation(MGlobalLocation location)
        {
            throw new ASLocationNotImplementedException(new NotImplementedException("Unable to resolve global location with Assets locator."));
        }

        protected override IAddress resolveUserLocation(MCurrentUserLocation location)
        {
            return new MLocalDirectoryAddress(((ASPath)ASConfiguration.EApplication.DefaultUserInstance.UserSettings.GetUserDataDir(PPSDataType.FuelStatistics)).Name);
        }

        protected override IAddress resolveSharedCorporateLocation(MSharedCorporateLocation location)
        {
            IUser user;
            // An explicit user on the location takes precedence over looking one up by account.
            if(!(location.User is null))
            {
                user = location.User;
            }
            else
            {
                // Otherwise the first installed user whose current account equals the location's
                // account is used. With no match, FirstOrDefault leaves user null and the address
                // is built without a user.
                user = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetAllInstalledUsers().Where(a => a.CurrentAccount.Equals(location.Account)).FirstOrDefault();
            }

            // Unlike MAssetLocator, this calls the GetSharedDataDir overload that takes no data
            // type.
            return new MLocalDirectoryAddress(((ASPath)ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(location.Account)).Name, user);
        }

        protected MWcfServiceAddress getWcfAddress(MGlobalLocation Location)
        {
            try
            {
                // Built the same way as MAssetLocator.getWcfAddress, joining the strings without a
                // separator; errors are wrapped in ASLocationException.
                MWcfServiceAddress address = new MWcfServiceAddress(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetGlobalLocationAddress() + "ASServerDirectoryServices/RepositoryService.svc");
                return address;
            }
            catch (Exception e)
            {
                throw new ASLocationException(e);
            }
        }
    }
}
