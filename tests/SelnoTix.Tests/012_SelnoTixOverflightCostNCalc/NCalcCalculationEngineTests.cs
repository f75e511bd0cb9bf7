/*
 * Checks how the NCalc engine evaluates authority formulas. A custom function registered on the
 * calculator is called with the segment's context, and the built-in Max works beside it. A call to
 * a function that is not registered fails only that segment and logs an error naming the function.
 */
using System;
using System.Linq;
using SelnoTix.OverflightCost.Core;
using SelnoTix.OverflightCost.NCalc;
using Xunit;

namespace SelnoTix.Tests.OverflightCost
{
    public class NCalcCalculationEngineTests
    {
        /// <summary>A custom function as a caller plugs it in: the segment's FIR length in letters times the argument.</summary>
        class PerFirLetter : CustomFunctionEvaluator<double>
        {
            /// <summary>
            /// The name given to the base is the name formulas use to call the function.
            /// </summary>
            public PerFirLetter() : base("PerFirLetter") { }
            /// <summary>
            /// The function reads the context's FIR code, so for "EDGG" the factor is 4.
            /// </summary>
            protected override double EvaluateCore(object[] parameters, IReadOnlyCalculationContext context) =>
                context.FIR.Length * Convert.ToDouble(parameters[0]);
        }

        [Fact]
        public void FormulasCallCustomFunctionsWithTheirContext()
        {
            // The formula replaces DE's standard expression, so EDGG with 300 NM passes 3 to
            // PerFirLetter, and FIXED_CHARGES is 10.
            var source = OfcTestData.Source(OfcTestData.Authorities("PerFirLetter([DISTANCE_NM] / 100) + Max([FIXED_CHARGES], 1)"));
            var calc = OfcTestData.Calculator(source, new[] { new PerFirLetter() });
            var result = calc.Calculate(OfcTestData.Segment(calc, "EDGG", ("DISTANCE_NM", 300)));
            // 4 letters * 3 + max(10, 1)
            Assert.Equal(22, result[0].Cost);
        }

        [Fact]
        public void UnknownFunctionFailsTheSegment()
        {
            // No functions are passed here, so Nope is unknown to the engine.
            var calc = OfcTestData.Calculator(OfcTestData.Source(OfcTestData.Authorities("Nope([DISTANCE_NM])")));
            var result = calc.Calculate(OfcTestData.Segment(calc, "EDGG", ("DISTANCE_NM", 300)));
            Assert.False(result[0].Success);
            Assert.Contains(result[0].LogEntries, x => x.Type == LogEntry.Types.Error && x.Message.Contains("Nope"));
        }
    }
}
