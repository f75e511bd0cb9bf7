/*
 * Converts between the XML parameter configuration and the core Parameter list. Reading joins
 * formula parameters to their definitions on definition code. Writing splits the parameters back
 * into shared definitions and per-code formula parameters.
 */
using SelnoTix.OverflightCost.Core;
using System.Collections.Generic;
using System.Linq;
using ParameterSchema = SelnoTix.OverflightCost.XmlSchema.ParameterSchema;

namespace SelnoTix.OverflightCost.XmlSource
{
    public class DefaultXmlParameterConverter : IXmlParameterConverter
    {
        /// <summary>
        /// Being an inner join, this drops a formula parameter whose definition code has no
        /// definition, and a definition code listed twice yields one Parameter per match. DataType
        /// is cast by its underlying value. The default is the first allowed value flagged
        /// IsDefault, or null when none is flagged. A null allowed-value list passes null for both
        /// the values and the default.
        /// </summary>
        public IReadOnlyList<Parameter> FromParameterConfiguration(ParameterSchema.ParameterConfiguration config)
        {
            return config.FormulaParameters
                .Join(config.ParameterDefinitions, x => x.DefinitionCode, s => s.Code, (f, s) => new Parameter(f.Code, s.Code, (DataType)s.DataType, f.UnitCode, s.AllowedValues?.Select(x => x.Value), s.AllowedValues?.FirstOrDefault(x => x.IsDefault)?.Value))
                .ToList();
        }

        /// <summary>
        /// One definition per definition code (taken from its first parameter) and one formula
        /// parameter per parameter code.
        /// </summary>
        public ParameterSchema.ParameterConfiguration ToParameterConfiguration(IReadOnlyList<Parameter> parameters)
        {
            return new ParameterSchema.ParameterConfiguration
            {
                Timestamp = System.DateTime.UtcNow,
                ParameterDefinitions = parameters.GroupBy(x => x.DefinitionCode).Select(x => x.First()).Select(p => new ParameterSchema.ParameterDefinition
                {
                    Name = p.DefinitionCode,
                    Code = p.DefinitionCode,
                    DataType = (ParameterSchema.DataType)p.DataType,
                    AllowedValues = p.AllowedValues.Select(v => new ParameterSchema.AllowedValue { Value = v, IsDefault = v == p.AllowedValues.DefaultValue }).ToArray()
                }).ToArray(),
                FormulaParameters = parameters.Select(p => new ParameterSchema.FormulaParameter { Code = p.Code, DefinitionCode = p.DefinitionCode, UnitCode = p.Unit }).ToArray()
            };
        }
    }
}
