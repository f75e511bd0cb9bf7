/*
 * Fills a missing GCD_DISTANCE parameter by copying the value of the context's DISTANCE parameter
 * under a GCD_DISTANCE parameter with the same unit. CanSpeculate agrees only when a DISTANCE
 * value exists, and GetParameterValue relies on that when it reads the value's parameter without a
 * null check.
 */
namespace SelnoTix.OverflightCost.Core.Speculation
{
    public class GCDParameterSpeculator : IParameterSpeculator
    {
        readonly IParameterRepository parameterRepository;

        public GCDParameterSpeculator(IParameterRepository parameterRepository)
        {
            this.parameterRepository = parameterRepository;
        }

        public int Priority => 0;

        public bool CanSpeculate(Parameter parameter, IReadOnlyCalculationContext context)
        {
            const string GCD_DEFINITION_CODE = "GCD_DISTANCE";

            return parameter.DefinitionCode == GCD_DEFINITION_CODE &&
                context.GetValuedParameterByDefintionCode("DISTANCE", false) != null;
        }

        public ISpeculationResult GetParameterValue(Parameter parameter, IReadOnlyCalculationContext context)
        {
            const string TO_COPY = "DISTANCE";

            var valuedParam = context.GetValuedParameterByDefintionCode(TO_COPY, false);
            // Both flags are false, so the repository is asked neither to throw nor to substitute
            // an unknown parameter. A unit with no GCD_DISTANCE counterpart is handled by the null
            // check below.
            var speculativeParameter = parameterRepository.GetParameter("GCD_DISTANCE", valuedParam.Parameter.Unit, false, false);

            // An empty result, returned with only a message when no matching parameter exists.
            var result = SpeculationResult.Create();

            if (speculativeParameter != null)
            {
                return SpeculationResult.Create(new ValuedParameter(speculativeParameter, valuedParam.Value))
                    .WithMessage($"No GCD_DISTANCE provided. Using value from {valuedParam.Parameter.Code} as fallback.");
            }
            else
            {
                return result.WithMessage($"Unable to find speculative parameter for GCD_DISTANCE with unit {valuedParam.Parameter.Unit}");
            }
        }
    }
}
