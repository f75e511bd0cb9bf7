/*
 * Holds an int flag that is read as a bool. Only the exact value 1 counts as true; 0, 2 or -1 all
 * read as false.
 */
namespace SelnoTix.Business.Configuration.Model
{
    public class FuelPriceSettings
    {
        public int ShouldUseGlobalFuelPriceForRouteCompare { get; set; }

        public bool ShouldUseGlobalFuelPriceForRouteCompareBool
        {
            get
            {
                return ShouldUseGlobalFuelPriceForRouteCompare == 1;
            }
        }
    }
}
