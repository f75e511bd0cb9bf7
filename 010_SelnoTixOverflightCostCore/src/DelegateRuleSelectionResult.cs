/*
 * Pairs a selected calculation with a delegate that computes the result; Execute invokes the
 * delegate on every call without caching. Empty has no calculation and returns 0, which
 * ApplyRuleSelection treats as no matching rule.
 */
using System;

namespace SelnoTix.OverflightCost.Core
{
    public class DelegateRuleSelectionResult : IRuleSelectionResult
    {
        private readonly Func<double> resultExecutor;
        public DelegateRuleSelectionResult(AuthorityCalculation calculation, Func<double> resultExecutor)
        {
            Calculation = calculation;
            this.resultExecutor = resultExecutor;
        }

        public AuthorityCalculation Calculation { get; private set; }

        public bool HasCalculation => Calculation != null;

        public double Execute()
        {
            return resultExecutor.Invoke();
        }

        public static readonly DelegateRuleSelectionResult Empty = new DelegateRuleSelectionResult(null, () => 0.0);
    }
}
