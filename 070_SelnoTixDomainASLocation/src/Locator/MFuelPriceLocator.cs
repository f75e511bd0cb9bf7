/*
 * A plain MDefaultDataLocator with a public constructor. Fuel prices resolve to its FuelStatistics
 * user directory or to the account's shared data directory.
 */
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Legacy;
using SelnoTix.Domain.ASLocation.Address;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation.Location;
using SelnoTix.Domain.ASLocation.Locator.Assets_Locators;
using System.Security.AccessControl;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;

namespace SelnoTix.Domain.ASLocation.Locator
{
    public class MFuelPriceLocator : MDefaultDataLocator
    {
        public MFuelPriceLocator() : base() { }
    }
}
