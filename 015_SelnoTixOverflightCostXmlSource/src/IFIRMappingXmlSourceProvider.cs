/*
 * Contract for any source that supplies the FIR mapping set.
 */
using SelnoTix.OverflightCost.XmlSchema.FirSchema;

namespace SelnoTix.OverflightCost.XmlSource
{
    public interface IFIRMappingXmlSourceProvider
    {
        FIRMappingSet GetFIRMapping();
    }
}
