/*
 * Holds the charge settings attached to one rule: currency, unit rate, fixed charges and a
 * formula, plus a link back to the owning rule. A null formula is replaced with RuleFormula.Empty,
 * so Formula is never null.
 */
namespace SelnoTix.OverflightCost.Core
{
    public class AuthorityCalculation
    {
        public AuthorityCalculation(string currency, double unitRate, double fixedCharges, RuleFormula formula, AuthorityRule parent)
        {
            Currency = currency;
            UnitRate = unitRate;
            FixedCharges = fixedCharges;
            Formula = formula ?? RuleFormula.Empty;
            Parent = parent;
        }

        public string Currency { get; private set; }

        public double UnitRate { get; private set; }

        public double FixedCharges { get; private set; }

        public RuleFormula Formula { get; private set; }

        public AuthorityRule Parent { get; private set; }
    }
}
