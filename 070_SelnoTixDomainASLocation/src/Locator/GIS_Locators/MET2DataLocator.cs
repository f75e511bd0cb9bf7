/*
 * A single lazily created instance points both global and shared locations at the configured MET2
 * data path. User locations throw ASLocationNotImplementedException.
 */
using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation.Address;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Location;

namespace SelnoTix.Domain.ASLocation.Locator.GIS_Locators
{
    public class MET2DataLocator : MGISLocator
    {
        private static MET2DataLocator instance;

        private MET2DataLocator()
        {
        }

        public static MET2DataLocator Instance
        {
            get
            {
                // The ?? assignment creates the instance on first read and returns the stored one
                // on later reads.
                return instance ?? (instance = new MET2DataLocator());
            }
        }

        protected override IAddress resolveGlobalLocation(MGlobalLocation location)
        {
            // Overrides MGISLocator's throwing global resolution. SupportsGlobalLocation stays
            // false, and ResolveLocation does not consult it.
            MLocalDirectoryAddress address = new MLocalDirectoryAddress(global::ASConfiguration.EApplication.GenericInstance.ApplicationSettings.MET2DataPath.ToString());
            return address;
        }

        protected override IAddress resolveUserLocation(MCurrentUserLocation location)
        {
            throw new ASLocationNotImplementedException(new NotImplementedException("Unable to resolve user location with METDataLocator."));
        }

        protected override IAddress resolveSharedCorporateLocation(MSharedCorporateLocation location)
        {
            // Returns the same path as the global case, whatever account the location names.
            MLocalDirectoryAddress address = new MLocalDirectoryAddress(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.MET2DataPath.ToString());
            return address;
        }
    }
}
