/*
 * Bundles all five XML source contracts into one provider, which can also hand out a data source
 * reference provider.
 */
using SelnoTix.OverflightCost.Core;

namespace SelnoTix.OverflightCost.XmlSource
{
    public interface ICompositeXmlSourceProvider : IParameterXmlSourceProvider, IAuthorityXmlSourceProvider, IFIRMappingXmlSourceProvider, IAirportMappingXmlSourceProvider, IUnitDefinitionXmlSourceProvider
    {
        IDataSourceReferenceProvider GetDataSourceReferenceProvider();
    }
}
