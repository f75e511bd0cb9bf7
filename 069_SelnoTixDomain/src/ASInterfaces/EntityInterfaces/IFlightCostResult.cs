/*
 * Carries the overflight costs, their sum, terminal charges and the total as ASMoney, plus a route
 * error message.
 */
using System.Collections.Generic;
using SelnoTix.Utility.ASUnits.Currency;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IFlightCostResult
    {
        IEnumerable<IEOverflightCost> OverflightCosts { get; set; }
        ASMoney SummedOverflightCost { get; set; }
        ASMoney TerminalChargeCost { get; set; }
        ASMoney TotalFlightCost { get; set; }
        string RouteErrorMessage { get; set; }
    }
}
