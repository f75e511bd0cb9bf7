/*
 * One numbered point of a route record, linked to its owning record in both directions.
 */
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.NavigationDatabase.Entity;

public class ESRSRouteItem {
    public int Id { get; set; }
    public int SRSId { get; set; }
    public int Number { get; set; }
    public ESRSData SRSData { get; set; }
    public IPoint Point { get; set; }

    /// <summary>
    /// Sets the back reference, then appends this item to the record; calling it twice adds the
    /// item twice, and srsData must not be null.
    /// </summary>
    public void SetSRSData(ESRSData srsData) {
        SRSData = srsData;
        SRSData.AddSRSRouteItem(this);
    }
}
