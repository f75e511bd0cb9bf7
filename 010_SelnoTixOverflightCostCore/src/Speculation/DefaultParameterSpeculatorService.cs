using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.OverflightCost.Core.Speculation
{
    /// <inheritdoc cref="IParameterSpeculatorService" />
    public class DefaultParameterSpeculatorService : IParameterSpeculatorService
    {
        private readonly IParameterSpeculator[] parameterSpeculators;


        /// <summary>
        /// Create a new instance using the provided list of <see cref="IParameterSpeculator"/> instances.
        /// </summary>
        /// <param name="parameterSpeculators"></param>
        public DefaultParameterSpeculatorService(IEnumerable<IParameterSpeculator> parameterSpeculators)
        {
            // sort by highest priority first, so that that we can simply grab the first element
            var list = (parameterSpeculators ?? Enumerable.Empty<IParameterSpeculator>()).OrderByDescending(x => x.Priority);
            // OrderByDescending is stable, so speculators with equal priority keep the order they
            // were supplied in.
            this.parameterSpeculators = list.ToArray();
        }

        /// <inheritdoc />
        public ValuedParameter FindSpeculativeParameter(Parameter parameter, ICalculationExecutionContext context)
        {
            // The first speculator that both accepts the parameter and succeeds wins. A failed
            // result falls through to the next, lower-priority speculator.
            for (int i = 0; i < parameterSpeculators.Length; ++i)
            {
                var speculator = parameterSpeculators[i];
                if (speculator.CanSpeculate(parameter, context))
                {
                    var res = speculator.GetParameterValue(parameter, context);
                    if (res.Success)
                    {
                        return res.SpeculativeParameter;
                    }
                }
            }

            // Null means no speculator produced a value. Callers must handle this case.
            return null;
        }
    }
}
