/*
 * Carries the outcome of a rule evaluation. CreateSuccess records the matched rule and its cost,
 * while CreateNoMatch yields no rule, a cost of 0 and Success false. The private constructor
 * limits results to these two shapes.
 */
namespace SelnoTix.OverflightCost.Core
{
    public class CalculationEngineResult
    {
        private CalculationEngineResult(AuthorityRule rule, int cost, bool success)
        {
            this.Rule = rule;
            this.Cost = cost;
            this.Success = success;
        }

        public bool HasRule => Rule != null;

        public AuthorityRule Rule { get; private set; }

        public int Cost { get; private set; }

        public bool Success { get; private set; }

        public static CalculationEngineResult CreateSuccess(AuthorityRule rule, int cost)
        {
            return new CalculationEngineResult(rule, cost, true);
        }

        public static CalculationEngineResult CreateNoMatch()
        {
            return new CalculationEngineResult(null, 0, false);
        }
    }
}
