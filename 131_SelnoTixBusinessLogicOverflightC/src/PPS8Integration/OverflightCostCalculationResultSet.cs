/*
 * Carries the outcome of pricing one route: a segment result for each FIR, holding its country,
 * cost, flown distance and success flag, and one terminal-charge result for the departure airport.
 * The total is computed from these when it is read. Every property has a private setter that only
 * the constructors assign.
 */
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.OverflightCost.PPS8Integration
{
    /// <summary>
    /// Charges of one route in the requested currency: one result per FIR segment, the terminal
    /// charge, and their total.
    /// </summary>
    public class OverflightCostCalculationResultSet
    {
        public OverflightCostCalculationResultSet(IReadOnlyList<OverflightCostSegmentResult> overflightCostResults, TerminalChargeCostResult terminalChargeResult)
        {
            OverflightCostResults = overflightCostResults;
            TerminalChargeResult = terminalChargeResult;
        }

        public IReadOnlyList<OverflightCostSegmentResult> OverflightCostResults { get; private set; }

        public TerminalChargeCostResult TerminalChargeResult { get; private set; }

        /// <summary>
        /// Recomputed on each read, and the Success flags do not affect it. For example, segment
        /// costs 120.5 and 80 plus a terminal cost of 40 give 240.5. With no segments the total is
        /// the terminal cost alone.
        /// </summary>
        public double TotalCost => OverflightCostResults.Sum(x => x.Cost) + TerminalChargeResult.Cost;
    }

    public class OverflightCostSegmentResult
    {
        public OverflightCostSegmentResult(string fir, OverflightCostCountry country, double cost, int distance, bool success)
        {
            FIR = fir;
            Country = country;
            Cost = cost;
            Distance = distance;
            Success = success;
        }

        public string FIR { get; private set; }

        /// <summary>
        /// As built by OverflightCostCalculatorService.Calculate, its code and name are empty
        /// strings rather than null when the FIR repository does not know the FIR.
        /// </summary>
        public OverflightCostCountry Country { get; private set; }

        public double Cost { get; private set; }

        public int Distance { get; private set; }

        public bool Success { get; private set; }
    }

    public class OverflightCostCountry
    {
        public OverflightCostCountry(string code, string name)
        {
            Code = code;
            Name = name;
        }

        public string Code { get; private set; }

        public string Name { get; private set; }
    }

    public class TerminalChargeCostResult
    {
        public TerminalChargeCostResult(string airportIcao, double cost, bool success)
        {
            AirportIcao = airportIcao;
            Cost = cost;
            Success = success;
        }

        public string AirportIcao { get; private set; }

        public double Cost { get; private set; }

        public bool Success { get; private set; }
    }
}
