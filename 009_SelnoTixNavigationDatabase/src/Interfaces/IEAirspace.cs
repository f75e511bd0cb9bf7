namespace SelnoTix.NavigationDatabase.Interfaces
{
    /// <summary>
    /// An airspace as the flight domain sees it: FIRs to avoid, cross or charge for, known by
    /// their identifier (e.g. "EDGG").
    /// </summary>
    public interface IEAirspace
    {
        string AirspaceIdentifier { get; }
    }

    /// <summary>
    /// Marks an airspace read with its own outline (restricted areas).
    /// </summary>
    public interface IAirspace : IEAirspace
    {
    }
}
