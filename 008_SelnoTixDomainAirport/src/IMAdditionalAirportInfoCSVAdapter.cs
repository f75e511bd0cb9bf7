/*
 * Contract whose single method returns every additional airport information entry as a list.
 */
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.Airport
{
    public interface IMAdditionalAirportInfoCSVAdapter
    {
        List<IEAdditionalAirportInfo>  GetAdditionalAirportInformation();

    }
}
