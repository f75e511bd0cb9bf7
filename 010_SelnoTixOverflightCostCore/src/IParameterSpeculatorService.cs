namespace SelnoTix.OverflightCost.Core
{
    /// <summary>
    /// Service which uses the provided calculation context to generate additional parameter information.
    /// <para>
    /// Allows the use of speculative input parameters. In case no input value has been provided, they
    /// may be deduced from the available information in order to execute the calculation.
    /// </para>
    /// </summary>
    public interface IParameterSpeculatorService
    {
        /// <summary>
        /// Try to find a speculative default valued parameter for a given input parameter.
        /// </summary>
        /// <param name="parameter"></param>
        /// <param name="context"></param>
        /// <returns>The fallback value or <c>null</c> if not used.</returns>
        ValuedParameter FindSpeculativeParameter(Parameter parameter, ICalculationExecutionContext context);
    }
}
