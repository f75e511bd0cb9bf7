namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Format of the data used to start the next leg.
    /// </summary>
    public enum NextLegDataFormat
    {
        LegacyUploadScheduleFlight,
        FLTNextLegFlight,
        // The schedule flights upload: the schedule's next-leg line, none, or the extended schedule line
        Persistent,
        NoData,
        SchedNextLegExt
    }
}
