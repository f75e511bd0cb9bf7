/*
 * Resolves shared corporate locations to a database service address built from an installed
 * navigation data set, and leaves every other location kind to the MGISLocator base. The set is
 * the most recent valid one at a chosen moment, taken from the installed sets that are read again
 * on each call. One lazily created instance is shared through Instance.
 */
using System;
using ASConfiguration;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Domain.ASLocation.Locator.GIS_Locators;
using SelnoTix.Domain.ASLocation.Location.Derived_Location_types;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASLocation
{
    public class AirportDatabaseLocator : MGISLocator
    {
        private static AirportDatabaseLocator instance;

        private AirportDatabaseLocator()
        { }

        public static AirportDatabaseLocator Instance
        {
            get
            {
                // Built on the first read, then reused.
                if (instance == null)
                {
                    instance = new AirportDatabaseLocator();
                }

                return instance;
            }
        }

        protected override IAddress resolveSharedCorporateLocation(MSharedCorporateLocation location)
        {
            INAVDataSets installedNav2Data = EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data();
            if (location is MNAVLocation)
            {
                MNAVLocation navlocation = (MNAVLocation)location;
                // With no strategy, or with the automatic strategy, the set is picked by the
                // departure time. Any other strategy uses the current time.
                if (navlocation.Strategy == null || navlocation.Strategy.Strategy == Location.MNavigationDatabaseLocationStrategy.StrategyType.Automatic)
                { return new MDatabaseServiceAddress(installedNav2Data.GetMostRecentValidNAVDataSet(navlocation.DepartureTime, false)); }
                return new MDatabaseServiceAddress(installedNav2Data.GetMostRecentValidNAVDataSet(DateTime.Now, false)); 
            }
            // Any other shared corporate location is handled like a navigation location with a
            // non-automatic strategy, so the current time decides the set.
            return new MDatabaseServiceAddress(installedNav2Data.GetMostRecentValidNAVDataSet(DateTime.Now, false)); 
            
        }

    }
}
