namespace SelnoTix.Domain.BorderIntersection.Entity
{
    /// <summary>
    /// NotSet is the default value of this enum.
    /// </summary>
    public enum BorderIntersectionItemType
    {
        NotSet,
        WayPoint,
        CountryIntersection,
        FirIntersection,
        /// <summary>
        /// A single item can mark a point where a country border and a flight-region border are
        /// crossed together.
        /// </summary>
        CountryAndFirIntersection,
        Airport,
        // A waypoint where the route enters another country (FlightPlanning's country filter).
        WayPointCountryCrossing,
        // The names FlightPlanning's exports and permits give the item types.
        Country = CountryIntersection,
        FirCrossing = FirIntersection,
        CountryFirCrossing = CountryAndFirIntersection,
        BorderPoint = CountryIntersection,
        StartPoint = Airport,
        EndPoint = Airport
    }
}
