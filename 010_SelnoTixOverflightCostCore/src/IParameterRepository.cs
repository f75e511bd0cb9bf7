using System.Collections.Generic;

namespace SelnoTix.OverflightCost.Core
{
    /// <summary>
    /// Repository service used to find and load <see cref="Parameter"/> instances.
    /// Is to be used by the underlying systems (<see cref="OverflightCostCalculator"/> itself)
    /// to determine all sorts of information about individual parameters.
    /// </summary>
    public interface IParameterRepository
    {
        /// <summary>
        /// Load a parameter by its code name.
        /// </summary>
        /// <param name="code"></param>
        /// <param name="throwIfNotFound"></param>
        /// <param name="unknownOnNotFound"></param>
        /// <returns></returns>
        Parameter GetParameter(string code, bool throwIfNotFound = true, bool unknownOnNotFound = true);

        /// <summary>
        /// Load a parameter by its definition code name and unit.
        /// </summary>
        /// <param name="definitionCode"></param>
        /// <param name="unitCode"></param>
        /// <param name="throwIfNotFound"></param>
        /// <param name="unknownOnNotFound"></param>
        /// <returns></returns>
        Parameter GetParameter(string definitionCode, string unitCode, bool throwIfNotFound = true, bool unknownOnNotFound = true);

        /// <summary>
        /// Get a list of all parameters.
        /// </summary>
        /// <returns></returns>
        IEnumerable<Parameter> GetAllParameters();
    }
}
