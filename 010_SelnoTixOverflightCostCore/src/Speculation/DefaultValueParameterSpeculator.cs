/*
 * Fallback speculator that supplies a parameter's configured default value. The value is parsed to
 * a double for numeric parameters and kept as the raw string otherwise. Its int.MinValue priority
 * places it last once the speculator service sorts by descending priority.
 */
namespace SelnoTix.OverflightCost.Core.Speculation
{
    /// <summary>
    /// Speculator which uses a default value of the parameter if provided.
    /// </summary>
    public class DefaultValueParameterSpeculator : IParameterSpeculator
    {
        /// <summary>
        /// Indicate lowest priority as this is a generic speculator.
        /// </summary>
        public int Priority => int.MinValue;

        /// <inheritdoc />
        public bool CanSpeculate(Parameter parameter, IReadOnlyCalculationContext context) =>
            parameter.AllowedValues.HasDefaultValue;

        /// <inheritdoc />
        public ISpeculationResult GetParameterValue(Parameter parameter, IReadOnlyCalculationContext context)
        {
            context.Info($"Using speculative default value of '{parameter.AllowedValues.DefaultValue}' for parameter {parameter.Code}");

            // Numeric parameters need the default parsed so the valued parameter holds a double,
            // not text.
            if(parameter.IsNumeric)
            {
                return CreateNumericSpeculationResult(parameter);
            }

            return SpeculationResult.Create(new ValuedParameter(parameter, parameter.AllowedValues.DefaultValue));
        }


        static ISpeculationResult CreateNumericSpeculationResult(Parameter parameter)
        {
            ValuedParameter vp = null;
            // If the default cannot be parsed, for example "abc", the result is created with a
            // null parameter.
            if (double.TryParse(parameter.AllowedValues.DefaultValue, out double d))
            {
                vp = new ValuedParameter(parameter, d);
            }
            return SpeculationResult.Create(vp);
        }
    }
}
