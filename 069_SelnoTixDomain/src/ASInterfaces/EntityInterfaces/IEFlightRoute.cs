/*
 * Declares a route's costs, remarks and messages. RouteTotalCost has only a getter, while the
 * terminal, flight and overflight costs can be set. Messages are added with a type and a source
 * and removed by source alone.
 */
using SelnoTix.Utility.ASUnits.Currency;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFlightRoute
    {
        ASMoney RouteTotalCost { get; }
        ASMoney RouteTerminalChargeCost { get; set; }
        ASMoney RouteTotalFlightCost { get; set; }
        ASMoney RouteSummedOverflightCost { get; set; }
        IEnumerable<IEOverflightCost> RouteOverflightCosts { get; set; }
        string RouteRemarks { get; set; }
        List<IEFlightRouteMessage> RouteMessages { get; set; }
        void RouteMessageAdd(string message, RouteMessageType type, string source);
        /// <summary>
        /// Removal takes only the source string, the same value that RouteMessageAdd receives.
        /// </summary>
        void RouteMessageRemove(string source);
        bool UseSpecifiedATCRoutingForFiling { get; set; }
    }
}
