namespace SelnoTix.OverflightCost.Core
{
    /// <summary>
    /// Service converting parameter values between units.
    /// </summary>
    public interface IParameterValueConverter
    {
        /// <summary>
        /// Whether a value can be converted from the source to the target unit.
        /// </summary>
        /// <param name="sourceUnitCode"></param>
        /// <param name="targetUnitCode"></param>
        /// <returns></returns>
        bool CanConvert(string sourceUnitCode, string targetUnitCode);

        /// <summary>
        /// Convert a value from the source to the target unit.
        /// </summary>
        /// <param name="sourceUnitCode"></param>
        /// <param name="targetUnitCode"></param>
        /// <param name="value"></param>
        /// <returns></returns>
        double Convert(string sourceUnitCode, string targetUnitCode, double value);

        /// <summary>
        /// Try to convert a value from the source to the target unit.
        /// </summary>
        /// <param name="sourceUnitCode"></param>
        /// <param name="targetUnitCode"></param>
        /// <param name="value"></param>
        /// <param name="result"></param>
        /// <returns></returns>
        bool TryConvert(string sourceUnitCode, string targetUnitCode, double value, out double result);
    }
}
