/*
 * Supplies one shared asset locator object; it adds no resolution behavior of its own, so every
 * location is handled by the MAssetLocator base.
 */
using ASConfiguration;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Domain.ASLocation.Locator.Assets_Locators;
using SelnoTix.Domain.ASLocation.Locator.GIS_Locators;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;

namespace SelnoTix.Domain.ASLocation
{
    public class AircraftLocator : MAssetLocator
    {
        private static AircraftLocator instance;

        private AircraftLocator()
        { }

        public static AircraftLocator Instance
        {
            get
            {
                // Created on the first read and reused on every later one.
                if (instance == null)
                {
                    instance = new AircraftLocator();
                }

                return instance;
            }
        }
    }
}
