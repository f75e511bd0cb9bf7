namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// A handler that a flight data filler hands special cases to; fillers test for the handler
    /// kind they need (e.g. IEERAHandler).
    /// </summary>
    public interface IEFlightDataFillerHandler
    {
    }
}
