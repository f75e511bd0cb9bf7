/*
 * Inherits every resolution rule from MDefaultDataLocator. User locations map to its
 * FuelStatistics user directory and shared ones to the account's shared data directory.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASLocation.Address;
using SelnoTix.Domain.ASLocation.Location;
using SelnoTix.Domain.ASLocation.Locator.Assets_Locators;
using SelnoTix.Legacy;
using SelnoTix.Utility.ASIoUtility;
using System.Security.AccessControl;

namespace SelnoTix.Domain.ASLocation.Locator
{
    public class MFuelPolicySpecificationLocator : MDefaultDataLocator
	{
        public MFuelPolicySpecificationLocator() : base() { }
    }
}
