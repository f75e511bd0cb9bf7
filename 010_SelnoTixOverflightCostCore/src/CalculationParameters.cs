/*
 * Collects caller-supplied parameter values for one calculation input: either an overflight
 * segment identified by its FIR or a terminal charge identified by an airport ICAO code.
 * WithParameter appends to the list and returns the same instance for chaining. Duplicates are not
 * checked here, but a second value for the same definition code makes the context fail when the
 * factory copies the values in.
 */
using System.Collections.Generic;

namespace SelnoTix.OverflightCost.Core
{
    public abstract class ContextParametersBase
    {
        public IReadOnlyList<ValuedParameter> ValuedParameters => valuedParameters;

        public ContextParametersBase WithParameter(Parameter parameter, double value)
        {
            valuedParameters.Add(new ValuedParameter(parameter, value));
            return this;
        }

        public ContextParametersBase WithParameter(Parameter parameter, string value)
        {
            valuedParameters.Add(new ValuedParameter(parameter, value));
            return this;
        }

        private readonly List<ValuedParameter> valuedParameters = new List<ValuedParameter>();
    }

    public class OverflightCostSegmentParameters : ContextParametersBase
    {
        public OverflightCostSegmentParameters(string fir)
        {
            FIR = fir;
        }

        public string FIR { get; private set; }
    }

    public class TerminalChargeParameters : ContextParametersBase
    {
        public TerminalChargeParameters(string airportIcao)
        {
            AirportIcao = airportIcao;
        }

        public string AirportIcao { get; private set; }
    }
}
