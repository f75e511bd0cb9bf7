/*
 * Holds parameters converted once from the XML parameter configuration and answers lookups by
 * code, or by definition and unit. Both GetParameter overloads search the list linearly and pass
 * their result to GetParameterInternal, which applies the shared not-found policy.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.OverflightCost.Core;
using SelnoTix.OverflightCost.XmlSchema.ParameterSchema;

namespace SelnoTix.OverflightCost.XmlSource
{
    public class XmlParameterRepository : IParameterRepository
    {
        private readonly IReadOnlyList<Parameter> parameters;

        public XmlParameterRepository(IParameterXmlSourceProvider sourceProvider,
                                      IXmlParameterConverter parameterConverter = null)
        {
            var config = sourceProvider.GetParameterConfiguration();

            // Without an explicit converter, DefaultXmlParameterConverter is used.
            parameterConverter = parameterConverter ?? new DefaultXmlParameterConverter();

            parameters = parameterConverter.FromParameterConfiguration(config);
        }

        public Parameter GetParameter(string code, bool throwIfNotFound = true, bool unknownOnNotFound = true)
        {
            // The match ignores case; if several parameters share a code, the first in list order
            // wins.
            var param = parameters.FirstOrDefault(x => x.Code.Equals(code, StringComparison.OrdinalIgnoreCase));
            return GetParameterInternal(param, throwIfNotFound, unknownOnNotFound, $"Parameter '{code}' not found");
        }

        public Parameter GetParameter(string definitionCode, string unitCode, bool throwIfNotFound = true, bool unknownOnNotFound = true)
        {
            var param = parameters.FirstOrDefault(x =>
                x.DefinitionCode.Equals(definitionCode, StringComparison.OrdinalIgnoreCase) &&
                x.Unit.Equals(unitCode, StringComparison.OrdinalIgnoreCase));

            return GetParameterInternal(param, throwIfNotFound, unknownOnNotFound, $"Parameter defintion '{definitionCode}' with unit '{unitCode}' not found");
        }

        private Parameter GetParameterInternal(Parameter parameter, bool throwIfNotFound, bool unknownOnNotFound, string exceptionMessage)
        {
            // When nothing matched, unknownOnNotFound takes precedence: throwIfNotFound is checked
            // only when it is false, and with both false the result is null.
            if (parameter is null)
            {
                if (unknownOnNotFound)
                {
                    // The fallback looks up UNKNOWN with throwing on and fallback off, so it
                    // cannot recurse and throws if UNKNOWN itself is absent.
                    parameter = GetParameter("UNKNOWN", true, false);
                }
                else if (throwIfNotFound)
                {
                    throw new OverflightCostException(exceptionMessage);
                }
            }

            return parameter;
        }

        public IEnumerable<Parameter> GetAllParameters()
        {
            return parameters;
        }

        public static XmlParameterRepository Create(string filepath)
        {
            // Loads the configuration from a file and wraps it in a static source provider, so the
            // normal constructor path and the default converter are used.
            var config = OverflightCostXmlSerializer.Load<ParameterConfiguration>(filepath);
            return new XmlParameterRepository(new StaticXmlSourceProvider(config));
        }
    }
}
