/*
 * Combines the generic string-keyed adapter for additional airport information with a method that
 * returns every entry as a list.
 */
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System.Collections.Generic;

namespace SelnoTix.Domain.Airport
{
    public interface IMAdditionalAirportFrequencyInfoCSVAdapter: IMGenericAdapter<string, IEAdditionalAirportInfo>
    {
        List<IEAdditionalAirportInfo> GetAdditionalAirportInformation();
    }
}
