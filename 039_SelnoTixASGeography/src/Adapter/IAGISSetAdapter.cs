/*
 * Declares an adapter contract that fills a caller-supplied list of states and reports success.
 */
using SelnoTix.ASGeography.Entity;
using SelnoTix.ASGeography.Mediator;
using System.Collections.Generic;

namespace SelnoTix.ASGeography.Adapter
{
    public interface IAGISSetAdapter
    {
        bool ReadCountrySet(ref List<EState> countrySet);
    }
}
