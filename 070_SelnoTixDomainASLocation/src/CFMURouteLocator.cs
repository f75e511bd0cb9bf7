/*
 * Exposes one lazily created, shared GIS locator that overrides nothing, so each location is
 * resolved exactly as the MGISLocator base resolves it.
 */
using ASConfiguration;
using SelnoTix.Domain.ASLocation.Locator.GIS_Locators;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;

namespace SelnoTix.Domain.ASLocation
{
    public class CFMURouteLocator : MGISLocator
    {
        private static CFMURouteLocator instance;

        private CFMURouteLocator()
        { }

        public static CFMURouteLocator Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new CFMURouteLocator();
                }

                return instance;
            }
        }
    }
}
