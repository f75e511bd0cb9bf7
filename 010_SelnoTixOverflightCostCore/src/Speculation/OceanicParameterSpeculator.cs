/*
 * Derives the IS_OCEANIC_FLIGHT parameter as "YES" or "NO" from the FIR repository entry for the
 * context's FIR.
 */
namespace SelnoTix.OverflightCost.Core.Speculation
{
    /// <summary>
    /// Speculator which uses the FIR entry to determine whether the selected FIR
    /// is oceanic or not.
    /// </summary>
    public class OceanicParameterSpeculator : IParameterSpeculator
    {
        const string PARAMETER_NAME = "IS_OCEANIC_FLIGHT";

        readonly IFIRRepository firRepository;

        public OceanicParameterSpeculator(IFIRRepository firRepository)
        {
            this.firRepository = firRepository;
        }

        /// <summary>
        /// Priority 0 ranks it ahead of the default-value speculator, which uses int.MinValue.
        /// </summary>
        public int Priority => 0;

        /// <inheritdoc />
        public bool CanSpeculate(Parameter parameter, IReadOnlyCalculationContext context) =>
            parameter.Code == PARAMETER_NAME;

        /// <inheritdoc />
        public ISpeculationResult GetParameterValue(Parameter parameter, IReadOnlyCalculationContext context)
        {
            var fir = firRepository.GetFIR(context.FIR);

            // An unknown FIR, meaning a null entry, counts as not oceanic, so the parameter
            // becomes "NO" rather than failing.
            var value = (fir?.IsOceanic ?? false) ? "YES" : "NO";
            context.Info($"Using speculative value of '{value}' for parameter {parameter.Code}");

            return SpeculationResult.Create(new ValuedParameter(parameter, value));
        }
    }
}
