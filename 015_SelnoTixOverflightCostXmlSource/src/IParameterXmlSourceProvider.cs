/*
 * Contract for any source that supplies the parameter configuration.
 */
using SelnoTix.OverflightCost.XmlSchema.ParameterSchema;

namespace SelnoTix.OverflightCost.XmlSource
{
    public interface IParameterXmlSourceProvider
    {
        ParameterConfiguration GetParameterConfiguration();
    }
}
