/*
 * One lazily created instance resolves flight lists with MAssetLocator's Assets user and shared
 * directories. It is reachable only through Instance because the constructor is private.
 */
using SelnoTix.Domain.ASLocation.Address;
using SelnoTix.Domain.ASLocation.Locator.Assets_Locators;

namespace SelnoTix.Domain.ASLocation.Locator
{
	public class MFlightListLocator : MAssetLocator
	{
		private static MFlightListLocator instance;

        private MFlightListLocator()
        {
        }

		public static MFlightListLocator Instance
        {
            get
            {
                if (instance is null)
                {
                    instance = new MFlightListLocator();
                }
                return instance;
            }
        }
    }
}
