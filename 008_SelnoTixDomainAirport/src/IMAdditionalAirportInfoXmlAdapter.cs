/*
 * Contract for a source that returns all additional airport information as a list.
 */
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.Airport
{
    public interface IMAdditionalAirportInfoXmlAdapter
    {
        List<IEAdditionalAirportInfo> GetAdditionalAirportInformation();

    }
}
