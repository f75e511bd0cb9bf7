/*
 * Shares MDefaultDataLocator's directories unchanged, so CSV statistics resolve to the same
 * FuelStatistics user directory as the other default-data locators.
 */
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Domain.ASLocation.Address;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation.Location;
using System.Security.AccessControl;
using SelnoTix.Domain.ASLocation.Locator.Assets_Locators;

namespace SelnoTix.Domain.ASLocation.Locator
{
	public class MFuelStatisticsCsvLocator : MDefaultDataLocator
	{
        public MFuelStatisticsCsvLocator() : base() { }
    }
}
