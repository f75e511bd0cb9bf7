namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS
{
    /// <summary>
    /// A sovereign country.
    /// </summary>
    public interface IESovereignCountry : IEPoliticalStateUnit
    {
    }

    /// <summary>
    /// An area claimed by more than one state.
    /// </summary>
    public interface IEDisputedCountry : IEPoliticalStateUnit
    {
    }

    /// <summary>
    /// An area whose state is not determined.
    /// </summary>
    public interface IEIndeterminateCountry : IEPoliticalStateUnit
    {
    }

    /// <summary>
    /// A territory at sea, such as an exclusive economic zone.
    /// </summary>
    public interface IEMaritimeTerritory : IEPoliticalStateUnit
    {
    }
}
