/*
 * Declares a settable country code holder and three political-state variants: sovereign and
 * dependency countries each name a sovereign state, and leased countries name owner and leaser
 * states.
 */
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS
{
    public interface IECountryCode
    {
        string Code { get; set; }
    }

    public interface IECountry:IEPoliticalStateUnit
    {
        string SovereignState { get; }
    }

    public interface IEDependencyCountry: IEPoliticalStateUnit
    {
        string SovereignState { get; }
    }

    public interface IELeasedCountry:IEPoliticalStateUnit
    {
        string OwnerState { get; }

       string LeaserState { get; }
    }
}
