/*
 * Defines a named airspace with a shape string and integer lower and upper flight level limits.
 * Four subtypes extend it, and the subtype is what tells national, special activity, temporary
 * restricted and FIR airspaces apart.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class Airspace : EntityBase
    {
        public string Name { get; set; }

        public string Shape { get; set; }

        public int LowerFLLimit { get; set; }

        public int UpperFLLimit { get; set; }
    }

    /// <summary>
    /// Adds the country code and name for an airspace tied to a country.
    /// </summary>
    public class NationalAirspace : Airspace
    {
        public string CountryCode { get; set; }

        public string CountryName { get; set; }
    }

    /// <summary>
    /// Adds no members, so only the runtime type marks an airspace as special activity.
    /// </summary>
    public class SpecialActivityAirspace : Airspace
    {
    }

    /// <summary>
    /// Adds no members, so only the runtime type marks an airspace as temporarily restricted.
    /// </summary>
    public class TemporaryFlightRestrictedAirspace : Airspace
    {
    }

    // Flight Information Region
    public class FIR : Airspace
    {
        public string ICAOCode { get; set; }
    }
}
