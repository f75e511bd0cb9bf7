/*
 * Carries the caller's SID and STAR choices: procedure names, runways, and a strategy for each
 * procedure.
 */
using System;

namespace SelnoTix.Utility.AtcRouteResolver.Contract
{
    public enum SidStarStrategyType
    {
        Default,
        Longest,
        Shortest,
        None,
        Homebrew
    }

    public class SidStarInfo
    {
        public string SID { get; set; }
        public string STAR { get; set; }
        public string DepRW { get; set; }
        public string DestRW { get; set; }
        public SidStarStrategyType SidStrategey { get; set; }
        public SidStarStrategyType StarStrategy { get; set; }

        public SidStarInfo()
        {
            SID = String.Empty;
            STAR = String.Empty;
            DepRW = String.Empty;
            DestRW = String.Empty;
            // Default is the enum's zero value, but a new SidStarInfo starts both strategies at
            // None, with every string empty rather than null.
            SidStrategey = SidStarStrategyType.None;
            StarStrategy = SidStarStrategyType.None;
        }
    }
}
