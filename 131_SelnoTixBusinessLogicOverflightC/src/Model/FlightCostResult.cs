/*
 * Carries the outcome of one overflight cost request: either per-FIR costs with summed, terminal
 * and total amounts, or an error message with an empty cost list.
 */
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.Currency;

namespace SelnoTix.BusinessLogic.OverflightCost.Model
{
    public class FlightCostResult: IFlightCostResult
    {
        public FlightCostResult()
        {
            OverflightCosts = new List<IEOverflightCost>();
            RouteErrorMessage = null;
        }

        /// <summary>
        /// This is the error result: the cost list is empty and the three money amounts stay unset.
        /// </summary>
        public FlightCostResult(string message)
        {
            OverflightCosts = new List<IEOverflightCost>();
            RouteErrorMessage = message;
        }

        public FlightCostResult(List<IEOverflightCost> overflightCosts, ASMoney summedOverflightCost, ASMoney terminalChargeCost, ASMoney totalCost, string message) : this()
        {
            // A null list is replaced with an empty one, so no constructor leaves OverflightCosts
            // null.
            this.OverflightCosts = overflightCosts ?? new List<IEOverflightCost>();
            this.SummedOverflightCost = summedOverflightCost;
            this.TerminalChargeCost = terminalChargeCost;
            this.TotalFlightCost = totalCost;
            this.RouteErrorMessage = message;
        }


        public IEnumerable<IEOverflightCost> OverflightCosts { get; set; }
        
        public ASMoney SummedOverflightCost { get; set; }
        public ASMoney TerminalChargeCost { get; set; }
        public ASMoney TotalFlightCost { get; set; }
        /// <summary>
        /// The calculator leaves this null on the success path.
        /// </summary>
        public string RouteErrorMessage { get; set; }
    }
}
