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
        Airport
    }
}
