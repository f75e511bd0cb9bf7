/*
 * Adds only a constructor to MDefaultDataLocator, so fuel rules use the same FuelStatistics user
 * directory and account shared data directory.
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
    public class MFuelRulesLocator : MDefaultDataLocator
    {
        public MFuelRulesLocator() : base() { }
    }
}
