/*
 * Speculator contract: callers check CanSpeculate before GetParameterValue, and Priority orders
 * speculators highest first; results carry messages, the value and a success flag.
 */
using System.Collections.Generic;

namespace SelnoTix.OverflightCost.Core.Speculation
{
    public interface IParameterSpeculator
    {
        int Priority { get; }

        bool CanSpeculate(Parameter parameter, IReadOnlyCalculationContext context);

        ISpeculationResult GetParameterValue(Parameter parameter, IReadOnlyCalculationContext context);
    }

    public interface ISpeculationResult
    {
        IEnumerable<string> Messages { get; }

        ValuedParameter SpeculativeParameter { get; }

        bool Success { get; }
    }
}
