/*
 * A single lazily created instance resolves only global locations, even though it keeps MLocator's
 * false SupportsGlobalLocation. The result is the legacy navigation directory of the most recent
 * valid installed NAV2 data set. User and shared locations throw
 * ASLocationNotImplementedException.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Legacy;
using SelnoTix.Utility.ASIoUtility;
using System;

namespace SelnoTix.Domain.ASLocation
{
    public class StandardRouteLocator : MLocator
    {
        private static StandardRouteLocator instance;

        private StandardRouteLocator()
        {
        }

        public static StandardRouteLocator Instance
        {
            get
            {
                if (instance is null)
                {
                    instance = new StandardRouteLocator();
                }
                return instance;
            }
        }

        protected override IAddress resolveGlobalLocation(MGlobalLocation location)
        {
            // The lookup runs on every call with the current UTC time, so the chosen data set can
            // change between calls as time passes.
            var InstalledNAV = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data().GetMostRecentValidNAVDataSet(DateTime.UtcNow, true);

            var LegacyPath = ((ASPath)ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetLegacyNavPath(InstalledNAV)).Path;

            // Uses the ASPath's Path property, whereas the asset locators use Name.
            return new MLocalDirectoryAddress(LegacyPath);
        }

        protected override IAddress resolveUserLocation(MCurrentUserLocation location)
        {
            throw new ASLocationNotImplementedException(new NotImplementedException("Unable to resolve user location with Standard Route locator."));
        }

        protected override IAddress resolveSharedCorporateLocation(MSharedCorporateLocation location)
        {
            throw new ASLocationNotImplementedException(new NotImplementedException("Unable to resolve shared company location with Standard Route locator."));
        }
    }
}
