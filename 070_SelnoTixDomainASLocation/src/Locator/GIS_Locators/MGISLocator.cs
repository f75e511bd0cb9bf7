/*
 * Base for geographic-data locators. It reports support for default, user and shared locations and
 * resolves shared ones to the account's AirportData shared directory. Global and user locations
 * throw ASLocationNotImplementedException, and subclasses replace those methods as needed.
 * MLocator.ResolveLocation dispatches here without reading the Supports flags.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASLocation.Address;
using SelnoTix.Domain.ASLocation.Location;
using SelnoTix.Legacy;
using SelnoTix.Utility.ASIoUtility;
using System;

namespace SelnoTix.Domain.ASLocation.Locator.GIS_Locators
{
    public abstract class MGISLocator : MLocator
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
                // Reports true while resolveUserLocation below throws. Only subclasses that
                // override it, such as MAdditionalAirportInformationLocator, give a user
                // directory.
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
            throw new ASLocationNotImplementedException(new NotImplementedException("Unable to resolve global location with GIS locator."));
        }

        protected override IAddress resolveUserLocation(MCurrentUserLocation location)
        {
            throw new ASLocationNotImplementedException(new NotImplementedException("Unable to resolve user location with GIS locator."));
        }

        protected override IAddress resolveSharedCorporateLocation(MSharedCorporateLocation location)
        {
            // The location's user is not passed to the address; only the account selects the
            // directory.
            return new MLocalDirectoryAddress(((ASPath)ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(PPSDataType.AirportData, location.Account)).Name);
        }
    }
}
