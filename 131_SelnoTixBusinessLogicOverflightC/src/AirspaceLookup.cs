/*
 * Adapts the shared FIR lookup to IAirspaceLookup, fetching every area from the local database
 * named by the stored connection string on each GetAllAreas call.
 */
using System.Collections.Generic;
using SelnoTix.Utility.GeoTools;

namespace SelnoTix.BusinessLogic.OverflightCost
{
    public class AirspaceLookup : IAirspaceLookup
    {
        private readonly string nav2ConnectionString;

        public AirspaceLookup(string nav2ConnectionString)
        {
            this.nav2ConnectionString = nav2ConnectionString;
        }

        public IList<IArea> GetAllAreas()
        {
            return SelnoTix.Utility.AirspaceLookup.FIRLookup.GetInstanceLocalDB(nav2ConnectionString).GetAllAreas();
        }
    }
}
