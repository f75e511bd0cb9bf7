/*
 * Sets IS_USA_FLIGHT to "YES" when either the departure or the destination airport code starts
 * with K, otherwise to "NO".
 */
namespace SelnoTix.OverflightCost.Core.Speculation
{
    public class UsaFlightParameterSpeculator : IParameterSpeculator
    {
        const string PARAMETER_NAME = "IS_USA_FLIGHT";

        public int Priority => 0;

        /// <inheritdoc />
        public bool CanSpeculate(Parameter parameter, IReadOnlyCalculationContext context) =>
            parameter.Code == PARAMETER_NAME;

        /// <inheritdoc />
        public ISpeculationResult GetParameterValue(Parameter parameter, IReadOnlyCalculationContext context)
        {
            // Case-insensitive first-letter test: "kjfk" and "KJFK" both count, while an empty or
            // null code does not.
            bool IsUsaAirport(string icao) => !string.IsNullOrEmpty(icao)
                && icao.ToUpper()[0] == 'K';


            // A missing parameter or a non-string value yields null, which the test treats as
            // non-US.
            var depApt = context.GetValuedParameterByDefintionCode("DEP")?.Value as string;
            var destApt = context.GetValuedParameterByDefintionCode("DEST")?.Value as string;

            var value = IsUsaAirport(depApt) || IsUsaAirport(destApt) ? "YES" : "NO";
            context.Info($"Using speculative value of '{value}' for parameter {parameter.Code}");

            return SpeculationResult.Create(new ValuedParameter(parameter, value));
        }
    }
}
