namespace SelnoTix.Domain.ASNAV.Entity
{
    /// <summary>
    /// How an autoroute segment joins its two points.
    /// </summary>
    public enum RouteConnectionType
    {
        DCT,
        Airway,
        NAT,
        OTS,
        SRS,
        SRSConnection
    }
}
