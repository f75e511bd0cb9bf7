/*
 * Empty subclass of Telerik's LocationCollection that adds no members to its base.
 */
using Telerik.Windows.Controls.Map;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public class AirportCollection: LocationCollection
    {
        public AirportCollection(): base()
        {
        }
    }
}
