/*
 * Adds nothing to MDefaultDataLocator. Fuel statistics resolve to its FuelStatistics user
 * directory and the account's shared data directory.
 */
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Legacy;
using SelnoTix.Domain.ASLocation.Address;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation.Location;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using System.Security.AccessControl;

namespace SelnoTix.Domain.ASLocation.Locator.Assets_Locators
{
    public class MFuelStatisticsLocator : MDefaultDataLocator
	{
        public MFuelStatisticsLocator() : base() { }    
    }
}
