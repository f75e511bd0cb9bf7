/*
 * Base for locators of asset files. It reports support for default, user and shared locations and
 * answers them with local directories for the Assets data type, taken from the application
 * settings. MLocator.ResolveLocation dispatches to these overrides, and global locations throw
 * ASLocationNotImplementedException. A helper builds a WCF service address from the configured
 * global address.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASLocation.Address;
using SelnoTix.Domain.ASLocation.Location;
using SelnoTix.Utility.ASIoUtility;
using System;

namespace SelnoTix.Domain.ASLocation.Locator.Assets_Locators
{
    public abstract class MAssetLocator : MLocator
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
            // Resolves to the default user's Assets data directory; the location argument is not
            // read.
            return new MLocalDirectoryAddress(((ASPath)ASConfiguration.EApplication.DefaultUserInstance.UserSettings.GetUserDataDir(PPSDataType.Assets)).Name);
        }

        protected override IAddress resolveSharedCorporateLocation(MSharedCorporateLocation location)
        {
            // The account selects the shared directory, and location.User is attached to the
            // resulting address.
            return new MLocalDirectoryAddress(((ASPath)ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(PPSDataType.Assets, location.Account)).Name, location.User);
        }

        protected MWcfServiceAddress getWcfAddress(MGlobalLocation Location)
        {
            try
            {
                // The relative service path is appended with no separator added, so the configured
                // global address must already end with one.
                MWcfServiceAddress address = new MWcfServiceAddress(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetGlobalLocationAddress()+ "ASServerDirectoryServices/RepositoryService.svc");
                return address;
            }
            catch (Exception e)
            {
                // Any failure, including one from the settings lookup, surfaces as
                // ASLocationException.
                throw new ASLocationException(e);
            }
        }
    }
}
