/*
 * Represents a charging authority with its name, code, category, the country codes it covers and a
 * list of top-level rules. AddRootRule creates a parentless AuthorityRule and appends it. Rule
 * trees start here and grow further through AuthorityRule.AddSubRule.
 */
using System.Collections.Generic;

namespace SelnoTix.OverflightCost.Core
{
    public class Authority
    {
        private readonly List<AuthorityRule> rootRules = new List<AuthorityRule>();
        private readonly string[] countryCodes;

        public Authority(string name, string code, AuthorityCategory category, string[] countryCodes)
        {
            this.Name = name;
            this.Code = code;
            this.Category = category;
            this.countryCodes = countryCodes;
        }

        /// <summary>
        /// Returns the array passed to the constructor itself, so changes to its elements are seen
        /// through every Authority that holds it.
        /// </summary>
        public string[] CountryCodes => countryCodes;

        public string Name { get; private set; }

        public string Code { get; private set; }

        public AuthorityCategory Category { get; private set; }

        public IReadOnlyList<AuthorityRule> RootRules => rootRules;

        public AuthorityRule AddRootRule(string name, RuleFormula formula)
        {
            var r = new AuthorityRule(name, formula);
            rootRules.Add(r);
            return r;
        }
    }
}
