namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE
{
    /// <summary>
    /// Airport listed as adequate for a flight in the calculation output.
    /// </summary>
    public interface IAdequateAirport : IAirport
    {
    }
}
