using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Legacy;
using SelnoTix.Domain.ASLocation.Address;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation.Location;
using SelnoTix.Domain.ASLocation.Locator.Assets_Locators;

namespace SelnoTix.Domain.ASLocation.Locator
{
    /// <summary>
    /// Plain MDefaultDataLocator. User and shared locations resolve, and global throws.
    /// </summary>
    public class MTaxiLocator : MDefaultDataLocator
    {
        public MTaxiLocator() : base() { }
    }
}
