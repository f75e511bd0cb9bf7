/*
 * One lazily created instance resolves crew data through MAircraftSpecificAssetLocator. User and
 * shared locations end in an aircraft subfolder of the Assets directories whenever a name is set.
 */
using SelnoTix.Domain.ASLocation.Locator.Assets_Locators;

namespace SelnoTix.Domain.ASLocation.Locator
{
    public class MCrewLocator : MAircraftSpecificAssetLocator
    {
        private static MCrewLocator instance;

        private MCrewLocator()
        {
        }

        public static MCrewLocator Instance
        {
            get
            {
                if (instance is null)
                {
                    instance = new MCrewLocator();
                }
                return instance;
            }
        }
    }
}
