/*
 * Builds a tree of rules in which each node has a name, a formula (RuleFormula.Empty when null),
 * child rules and at most one calculation. The public constructor creates a root with no parent,
 * while AddSubRule creates children linked back through Parent. That link lets a calculation's
 * rule path be walked from leaf to root.
 */
using System.Collections.Generic;

namespace SelnoTix.OverflightCost.Core
{
    public class AuthorityRule
    {
        public AuthorityRule(string name, RuleFormula formula)
            : this(name, formula, null)
        {

        }

        private readonly List<AuthorityRule> subRules = new List<AuthorityRule>();

        private AuthorityRule(string name, RuleFormula formula, AuthorityRule parent)
        {
            Name = name;
            Formula = formula ?? RuleFormula.Empty;
            Parent = parent;
        }

        public string Name { get; private set; }

        public RuleFormula Formula { get; private set; }

        public AuthorityRule Parent { get; private set; }

        public bool HasParent => Parent != null;

        public IReadOnlyList<AuthorityRule> SubRules => subRules;

        public bool HasSubRules => subRules.Count > 0;

        public AuthorityCalculation Calculation { get; private set; }

        public bool HasCalculation => Calculation != null;

        public AuthorityRule AddSubRule(string name, RuleFormula formula)
        {
            var s = new AuthorityRule(name, formula, this);
            subRules.Add(s);
            return s;
        }

        /// <summary>
        /// Replaces any calculation set earlier and records this rule as the new calculation's
        /// Parent.
        /// </summary>
        public AuthorityCalculation AddCalculation(string currency, double unitRate, double fixedCharges, RuleFormula formula)
        {
            return Calculation = new AuthorityCalculation(currency, unitRate, fixedCharges, formula, this);
        }
    }
}
