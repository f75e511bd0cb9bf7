/*
 * Links a numbered SRS route point to its parent ERADData, keeping a back reference and membership
 * in the parent's list.
 */
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.NavigationDatabase.Entity
{
    public class ERADSRSRouteItem
    {
        public int Id { get; set; }

        public int Number { get; set; }

        public string RADAnnex { get; set; }

        public int RADNumber { get; set; }

        public ERADData RADData { get; set; }

        public IPoint Point { get; set; }

        public void SetRADData(ERADData radData)
        {
            RADData = radData;
            // A null radData throws here, after RADData has already been set to null.
            RADData.AddSRSRouteItem(this);
        }
    }
}
