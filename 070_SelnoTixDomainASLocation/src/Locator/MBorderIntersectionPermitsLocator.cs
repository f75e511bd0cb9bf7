/*
 * Takes all resolution from MDefaultDataLocator, so permit data uses the FuelStatistics user
 * directory and the account's shared data directory.
 */
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Legacy;
using SelnoTix.Domain.ASLocation.Address;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation.Location;
using SelnoTix.Domain.ASLocation.Locator.Assets_Locators;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;

namespace SelnoTix.Domain.ASLocation.Locator
{
    public class MBorderIntersectionPermitsLocator :  MDefaultDataLocator
    {
        public MBorderIntersectionPermitsLocator() : base() { }
    }
}
