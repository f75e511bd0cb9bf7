/*
 * Inherits MDefaultDataLocator unchanged. Callsign data resolves to its FuelStatistics user
 * directory or the account's shared data directory.
 */
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Legacy;
using SelnoTix.Domain.ASLocation.Address;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation.Location;
using SelnoTix.Domain.ASLocation.Locator.Assets_Locators;

namespace SelnoTix.Domain.ASLocation.Locator
{
	public class MATCCallsignLocator : MDefaultDataLocator
	{
        public MATCCallsignLocator() : base() { }
    }
}
