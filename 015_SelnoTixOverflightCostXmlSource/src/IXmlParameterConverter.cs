/*
 * Converts in both directions between the XML parameter configuration and a read-only list of core
 * Parameter objects.
 */
using System.Collections.Generic;
using SelnoTix.OverflightCost.Core;
using SelnoTix.OverflightCost.XmlSchema.ParameterSchema;

namespace SelnoTix.OverflightCost.XmlSource
{
    public interface IXmlParameterConverter
    {
        IReadOnlyList<Parameter> FromParameterConfiguration(ParameterConfiguration config);
        ParameterConfiguration ToParameterConfiguration(IReadOnlyList<Parameter> parameters);
    }
}
