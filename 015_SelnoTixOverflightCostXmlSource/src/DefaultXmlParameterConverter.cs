using SelnoTix.OverflightCost.Core;
using System.Collections.Generic;
using System.Linq;
using ParameterSchema = SelnoTix.OverflightCost.XmlSchema.ParameterSchema;

namespace SelnoTix.OverflightCost.XmlSource
{
    public class DefaultXmlParameterConverter : IXmlParameterConverter
    {
        public IReadOnlyList<Parameter> FromParameterConfiguration(ParameterSchema.ParameterConfiguration config)
        {
            // Inner join: a formula parameter whose DefinitionCode has no matching definition is
            // dropped silently, and one matching several definitions yields several parameters.
            return config.FormulaParameters
                .Join(config.ParameterDefinitions, x => x.DefinitionCode, s => s.Code, (f, s) => new Parameter(f.Code, s.Code, s.DataType, f.UnitCode, s.AllowedValues?.Select(x => x.Value), s.AllowedValues?.FirstOrDefault(x => x.IsDefault).Value))
                .ToList();
        }
    }
}
