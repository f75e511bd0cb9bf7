namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Format of the data used to start the next leg.
    /// </summary>
    public enum NextLegDataFormat
    {
        LegacyUploadScheduleFlight,
        FLTNextLegFlight
    }
}
