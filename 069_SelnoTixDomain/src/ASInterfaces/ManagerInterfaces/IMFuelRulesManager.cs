/*
 * Gives a flight's fuel rules keyed by string, or the single rule chosen for it, and recalculates
 * with a current rule.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.LogicInterfaces;
using ASInterfaces.UserInterfaces;
using System.Collections.Generic;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMFuelRulesManager : IUserSpecificManager
    {
        Dictionary<string, IEFuelRule> GetFuelRules(IEFlightSpecification flightSpec);

        IEFuelRule GetFuelRule(IEFlightSpecification flightSpec);

        /// <summary>
        /// Each override flag defaults to false, so callers pass only the values the user changed.
        /// </summary>
        bool Recalculate(IEFlightSpecification flightSpec, IEFuelRule currentFuelRule, bool hasUserOverriddenFuelRule = false, bool hasUserOverriddenReserveFuel = false, bool hasUserOverriddenHoldingFuel = false, bool hasUserOverriddenHoldingFuelMinuttes = false);
    }
}
