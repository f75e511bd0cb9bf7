namespace SelnoTix.OverflightCost.Core
{
    /// <summary>
    /// Service responsible creating and outputting log entries during calculations.
    /// The "consumer" is the customer software component using this library wanting
    /// to get some insights into the calculations.
    /// </summary>
    public interface ICalculationLogger
    {
        /// <summary>
        /// Log method for informational messages.
        /// </summary>
        /// <param name="message"></param>
        void Info(string message);

        /// <summary>
        /// Log method for warning messages.
        /// </summary>
        /// <param name="message"></param>
        void Warning(string message);

        /// <summary>
        /// Log method for error messages.
        /// </summary>
        /// <param name="message"></param>
        void Error(string message);

        /// <summary>
        /// Log method for debug messages.
        /// </summary>
        /// <param name="message"></param>
        void Debug(string message);
    }
}
