using System.Collections.Generic;

namespace SelnoTix.OverflightCost.Core
{
    /// <summary>
    /// Main service of this libary used to perform cost calculation of airspacing overfly usage.
    /// </summary>
    public interface IOverflightCostCalculator
    {
        /// <summary>
        /// Finds a parameter by its code.
        /// </summary>
        Parameter FindParameter(string code);

        /// <summary>
        /// Finds a parameter by its definition code and unit, such as a distance in a given unit.
        /// </summary>
        Parameter FindParameter(string definitionCode, string unitCode);

        /// <summary>
        /// The list of all parameters supported by underlying systems.
        /// </summary>
        IEnumerable<Parameter> KnownParameters { get; }

        /// <summary>
        /// Calculate the costs of the segment using the provided authority.
        /// </summary>
        /// <param name="parameter"></param>
        /// <param name="logger"></param>
        /// <returns></returns>
        IOverflightCostResult Calculate(OverflightCostSegmentParameters parameter, ICalculationLogger logger = default);

        /// <summary>
        /// Calculate the cost for the multiple segments using the provided authority parameter.
        /// </summary>
        /// <param name="parameters"></param>
        /// <param name="logger"></param>
        /// <returns></returns>
        IOverflightCostResult Calculate(OverflightCostSegmentParameters[] parameters, ICalculationLogger logger = default);

        /// <summary>
        /// Calculates the charge at a single airport. It returns one item, not one per segment.
        /// </summary>
        ITerminalChargeResult CalculateTerminalCharge(TerminalChargeParameters parameter, ICalculationLogger logger = default);
    }
}
