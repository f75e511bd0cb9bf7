namespace SelnoTix.OverflightCost.Core
{
    /// <summary>
    /// Factory service create new instance of <see cref="IOverflightCostCalculator"/>
    /// using the configuration provided via constructor (should the implementing type is
    /// instantiated by an IOC containder).
    /// </summary>
    public interface IOverflightCostCalculatorFactory
    {
        /// <summary>
        /// Create a new instance of type <see cref="OverflightCostCalculator"/>.
        /// </summary>
        /// <returns></returns>
        OverflightCostCalculator CreateCalculator();
    }
}
