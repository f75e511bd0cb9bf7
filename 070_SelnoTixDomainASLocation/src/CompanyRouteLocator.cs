/*
 * Resolves only shared corporate locations, to the company route data directory shared for the
 * location's account; global and user locations are rejected. The rest of the dispatch is left to
 * the MLocator base, and one lazily created instance is shared through Instance.
 */
using System;
using ASConfiguration;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASLocation
{
    public class CompanyRouteLocator : MLocator
    {
        private static CompanyRouteLocator instance;

        private CompanyRouteLocator()
        { }

        public static CompanyRouteLocator Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new CompanyRouteLocator();
                }

                return instance;
            }
        }

        protected override IAddress resolveGlobalLocation(MGlobalLocation location)
        {
            // The NotImplementedException is wrapped so that callers can catch a location
            // exception type.
            throw new ASLocationNotImplementedException(new NotImplementedException("Unable to resolve global location with Company Route locator."));
        }
        protected override IAddress resolveUserLocation(MCurrentUserLocation location)
        {
            throw new ASLocationNotImplementedException(new NotImplementedException("Unable to resolve user location with Company Route locator."));
        }
        protected override IAddress resolveSharedCorporateLocation(MSharedCorporateLocation location)
        {
            // The account may be null, as MSharedCorporateLocation allows; only the directory Name
            // goes into the address.
            return new MLocalDirectoryAddress(EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(PPSDataType.CompanyRouteDataset, location.Account).Name, null);
        }
    }
}
