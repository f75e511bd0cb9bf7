namespace SelnoTix.NavigationDatabase.Interfaces
{
    /// <summary>
    /// Airspace (FIR) of the navigation database, named by its ICAO identifier.
    /// </summary>
    public interface IEAirspace
    {
        string AirspaceIdentifier { get; }
    }
}
