/*
 * Contract for any source that supplies the airport mapping set.
 */
using SelnoTix.OverflightCost.XmlSchema.AirportSchema;

namespace SelnoTix.OverflightCost.XmlSource
{
    public interface IAirportMappingXmlSourceProvider
    {
        AirportMappingSet GetAirportMapping();
    }
}
