/*
 * Runs the calculator built by OfcTestData end to end. Segments are filled through FindParameter,
 * priced by the rules of their FIR's authority, and returned as one result item per segment in
 * input order. Expected costs are whole numbers rounded from the formula value, so 92.6 becomes 93
 * and 185.2 becomes 185. Failures stay per segment: the overall Success is false when any item
 * fails, while the other items are still priced. Logging is checked both in each item's LogEntries
 * and through a logger the caller supplies.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.OverflightCost.Core;
using Xunit;

namespace SelnoTix.Tests.OverflightCost
{
    public class OverflightCostCalculatorTests
    {
        [Fact]
        public void TwoFirSegmentsArePricedByTheirAuthoritiesFormulas()
        {
            // The dictionary is passed through untouched; the final assertion checks identity, not
            // equal contents.
            var refs = new Dictionary<string, Guid> { { "authorities", Guid.NewGuid() } };
            var calc = OfcTestData.Calculator(references: refs);
            // The lowercase "lfff" is still priced by France and reported as "LFFF", so FIR codes
            // are matched without regard to case and normalised in the result.
            var result = calc.Calculate(new[]
            {
                OfcTestData.Segment(calc, "EDGG", ("DISTANCE_NM", 300)),
                OfcTestData.Segment(calc, "lfff", ("DISTANCE_NM", 200))
            });
            Assert.True(result.Success);
            // DE: 300 NM * 2.5 + 10; FR: 200 NM = 370.4 km, / 100 * 50 = 185.2
            Assert.Equal(new[] { 760, 185 }, result.Items.Select(x => x.Cost));
            Assert.Equal(new[] { "EDGG", "LFFF" }, result.Items.Select(x => x.FIR));
            Assert.Equal("France", result[1].Authority);
            Assert.Equal("EUR", result[1].Currency);
            Assert.Equal("[DISTANCE_KM] / 100 * [UNIT_RATE]", result[1].CalculationFormula);
            Assert.Same(refs, result.DataSourceReferences);
        }

        [Fact]
        public void SegmentWithoutAuthorityOrWithFailingFormulaFailsAloneWithZeroCost()
        {
            var calc = OfcTestData.Calculator();
            // ZZZZ has no FIR entry, so no authority is found for it. The bare EDGG segment has no
            // distance. The LFFF segment still prices: 100 NM = 185.2 km, / 100 * 50 = 92.6,
            // rounded to 93.
            var result = calc.Calculate(new[]
            {
                OfcTestData.Segment(calc, "ZZZZ", ("DISTANCE_NM", 300)),
                OfcTestData.Segment(calc, "EDGG"),
                OfcTestData.Segment(calc, "LFFF", ("DISTANCE_NM", 100))
            });
            Assert.False(result.Success);
            Assert.False(result[0].Success);
            Assert.Equal(0, result[0].Cost);
            // no DISTANCE and nothing to speculate it from
            Assert.False(result[1].Success);
            Assert.Contains(result[1].LogEntries, x => x.Message.Contains("Unable to find speculative parameter: DISTANCE_NM"));
            Assert.True(result[2].Success);
            Assert.Equal(93, result[2].Cost);
        }

        [Fact]
        public void TerminalChargeOfAnAirportUsesItsAirportAuthority()
        {
            var calc = OfcTestData.Calculator();
            // The lowercase ICAO code "eddf" still resolves, through the airport mapping, to the
            // Frankfurt airport authority.
            var p = new TerminalChargeParameters("eddf");
            // The weight is given in LBS while DEAPT's formula reads MTOW_T, so the value is
            // converted with the rate from Units.
            p.WithParameter(calc.FindParameter("MTOW", "LBS"), 110000);
            var result = calc.CalculateTerminalCharge(p);
            // 110000 lbs = 49.895 t, * 4
            Assert.True(result.Success);
            Assert.Equal(200, result.ResultItem.Cost);
            Assert.Equal("Frankfurt", result.ResultItem.Authority);

            // LFPG is not in the airport mapping, so the result reports failure instead of
            // throwing.
            Assert.False(calc.CalculateTerminalCharge(new TerminalChargeParameters("LFPG")).Success);
        }

        [Fact]
        public void ParametersAreFoundByCodeOrByDefinitionAndUnit()
        {
            var calc = OfcTestData.Calculator();
            // Lookup by definition and unit accepts the lowercase unit "km", lookup by code
            // accepts "distance_nm", and an unknown code gives null.
            Assert.Equal("DISTANCE_KM", calc.FindParameter("DISTANCE", "km").Code);
            Assert.Equal("DISTANCE", calc.FindParameter("distance_nm").DefinitionCode);
            Assert.Null(calc.FindParameter("WIND"));
            Assert.Contains(calc.KnownParameters, x => x.Code == "IS_OCEANIC_FLIGHT" && x.IsString);
        }

        [Fact]
        public void ContextRefusesASecondValueForTheSameQuantity()
        {
            var calc = OfcTestData.Calculator();
            // 555.6 km is the same 300 NM in another unit; both values map to the DISTANCE
            // definition, so the second one is refused.
            var result = calc.Calculate(OfcTestData.Segment(calc, "EDGG", ("DISTANCE_NM", 300), ("DISTANCE_KM", 555.6)));
            // the refusal is logged as an error and the first value stays
            Assert.Contains(result[0].LogEntries, x => x.Type == LogEntry.Types.Error && x.Message.Contains("already known: DISTANCE"));
            // 760 is the price of the first value, 300 * 2.5 + 10.
            Assert.Equal(760, result[0].Cost);
        }

        [Fact]
        public void MissingValuesAreSpeculated()
        {
            var calc = OfcTestData.Calculator();
            // LFOO with 120 NM taken as the great-circle distance costs 120 * 10 = 1200. EDGG
            // departing kjfk takes DE's usa rule, whose formula is FIXED_CHARGES = 5. LFFF with
            // EXEMPT YES takes FR's exempt rule and costs 0.
            var result = calc.Calculate(new[]
            {
                // oceanic from the FIR, GCD_DISTANCE from DISTANCE, EXEMPT from its default
                OfcTestData.Segment(calc, "LFOO", ("DISTANCE_NM", 120)),
                // a departure from the USA selects DE's first rule
                OfcTestData.Segment(calc, "EDGG", ("DISTANCE_NM", 300), ("DEP", "kjfk")),
                OfcTestData.Segment(calc, "LFFF", ("DISTANCE_NM", 300), ("EXEMPT", "YES"))
            });
            Assert.Equal(new[] { 1200, 5, 0 }, result.Items.Select(x => x.Cost));
            Assert.True(result.Success);
        }

        [Fact]
        public void EachRunLogsItsRulePathAndCostUnderItsIds()
        {
            var calc = OfcTestData.Calculator();
            var lines = new List<string>();
            // The logger passed to Calculate receives lines prefixed with the execution id and the
            // segment's context id, apart from the item's own LogEntries.
            var result = calc.Calculate(OfcTestData.Segment(calc, "LFFF", ("DISTANCE_NM", 200)), new Lines(lines));
            var item = result[0];
            // The debug text is matched exactly, including the count of two rule levels for FR's
            // nested rule.
            Assert.Contains(item.LogEntries, x => x.Type == LogEntry.Types.Debug && x.Message == "Using rule path (2): [EMPTY RULE] -> [EMPTY RULE]");
            Assert.Contains($"{result.ExecutionId} / {item.ContextId}: Calculation completed with the cost of EUR 185", lines);
        }

        /// <summary>The logger a caller hands in.</summary>
        class Lines : ICalculationLogger
        {
            /// <summary>
            /// Every level appends to the one list, so the test sees all messages in the order they
            /// arrive.
            /// </summary>
            private readonly List<string> lines;
            public Lines(List<string> lines) { this.lines = lines; }
            public void Debug(string message) => lines.Add(message);
            public void Info(string message) => lines.Add(message);
            public void Warning(string message) => lines.Add(message);
            public void Error(string message) => lines.Add(message);
        }

        [Fact]
        public void UnknownParameterThrowsWhenAskedTo()
        {
            var repository = new SelnoTix.OverflightCost.XmlSource.XmlParameterRepository(OfcTestData.Source());
            // Without the flags, an unknown code yields a placeholder whose Code is
            // Parameter.UNKNOWN rather than null; with the first flag set, the same lookup throws.
            Assert.Equal(Parameter.UNKNOWN, repository.GetParameter("WIND").Code);
            Assert.Throws<OverflightCostException>(() => repository.GetParameter("WIND", true, false));
        }
    }
}
