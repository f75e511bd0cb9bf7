/*
 * Converts between the XML authority schema and the core Authority model in both directions.
 * Reading builds a core Authority from each schema authority. It then adds the root rules, and
 * AddRuleContent fills each one recursively with sub-rules or a calculation. CreateFormula turns
 * every schema formula into a RuleFormula. Writing maps each core authority back through
 * CreateXmlAuthority, CreateXmlRule, CreateXmlCalculation and CreateXmlFormula, then sorts the
 * result and stamps it with a timestamp. Missing arrays on the schema side are read as empty, so
 * an authority set with no authorities yields an empty list.
 */
using SelnoTix.OverflightCost.Core;
using System.Collections.Generic;
using System.Linq;
using AuthoritySchema = SelnoTix.OverflightCost.XmlSchema.AuthoritySchema;

namespace SelnoTix.OverflightCost.XmlSource
{
    public class DefaultXmlAuthorityConverter : IXmlAuthorityConverter
    {
        public IReadOnlyList<Authority> FromAuthoritySet(AuthoritySchema.AuthoritySet authoritySet)
        {
            var authorities = authoritySet.Authorities ?? new AuthoritySchema.Authority[0];
            var result = new List<Authority>(authorities.Length);

            for (int i = 0; i < authorities.Length; i++)
            {
                var authority = authorities[i];

                // Category text that is null or not a member name falls back to Country; see
                // ParseWithBackwardsCompatibility.
                var category = ParseWithBackwardsCompatibility(authority.Category);
                var item = new Authority(authority.Name, authority.Code, category, authority.Countries);

                result.Add(item);

                // Each root rule is created on the authority first, so the node exists before
                // AddRuleContent fills it; a null rule array adds no rules.
                foreach (var rule in authority.Rules ?? new AuthoritySchema.AuthorityRule[0])
                {
                    var root = item.AddRootRule(rule.Name, CreateFormula(rule.Formula));
                    AddRuleContent(root, rule);
                }
            }

            return result;
        }

        /// <summary>
        /// Enum.TryParse without the ignore-case flag is case-sensitive. Text that differs from a
        /// member name only in letter case fails the parse and becomes Country, and so does a null
        /// string.
        /// </summary>
        private AuthorityCategory ParseWithBackwardsCompatibility(string category)
        {
            if (System.Enum.TryParse<AuthorityCategory>(category, out var result))
            {
                return result;
            }

            return AuthorityCategory.Country;
        }

        /// <summary>
        /// A calculation takes precedence: when the source rule has one, it is attached and the
        /// source's sub-rules are not read. Otherwise each sub-rule is added under the given rule
        /// and filled by recursing, so the XML nesting depth is reproduced in the core tree.
        /// </summary>
        private void AddRuleContent(AuthorityRule rule, AuthoritySchema.AuthorityRule src)
        {
            if (src.HasCalculation)
            {
                AddRuleCalculation(rule, src.Calculation);
                return;
            }

            foreach (var subRule in src.SubRules ?? new AuthoritySchema.AuthorityRule[0])
            {
                var target = rule.AddSubRule(subRule.Name, CreateFormula(subRule.Formula));
                AddRuleContent(target, subRule);
            }
        }

        private void AddRuleCalculation(AuthorityRule rule, AuthoritySchema.AuthorityCalculation src)
        {
            rule.AddCalculation(src.Currency, src.UnitRate, src.FixedCharges, CreateFormula(src.Formula));
        }

        /// <summary>
        /// A missing formula element becomes RuleFormula.Empty instead of null, so every rule and
        /// calculation built here carries a formula object.
        /// </summary>
        private RuleFormula CreateFormula(AuthoritySchema.RuleFormula formula)
        {
            if (formula == null)
            {
                return RuleFormula.Empty;
            }

            return new RuleFormula(formula.FormulaText, formula.OriginFormulaText, formula.Parameters, formula.UnknownParameters);
        }

        /// <summary>
        /// Because of the sort by authority code, the input list order has no effect on the written
        /// XML. Timestamp is the current UTC time at each call, so two writes of the same
        /// authorities differ in that field.
        /// </summary>
        public AuthoritySchema.AuthoritySet ToAuthoritySet(IReadOnlyList<Authority> authorities)
        {
            var result = new AuthoritySchema.AuthoritySet
            {
                Timestamp = System.DateTime.UtcNow,
                Authorities = authorities
                    .Select(x => CreateXmlAuthority(x))
                    .OrderBy(x => x.Code)
                    .ToArray()
            };

            return result;
        }

        /// <summary>
        /// Category is written as its enum name, so reading this output back keeps each authority's
        /// category.
        /// </summary>
        private AuthoritySchema.Authority CreateXmlAuthority(Authority authority)
        {
            return new AuthoritySchema.Authority
            {
                Name = authority.Name,
                Code = authority.Code,
                Category = authority.Category.ToString(),
                Countries = authority.CountryCodes,
                Rules = authority.RootRules.Select(x => CreateXmlRule(x)).ToArray()
            };
        }

        /// <summary>
        /// An absent calculation or absent sub-rules are written as null rather than as empty
        /// arrays, and sub-rules recurse through this same method. If a rule has both, both are
        /// written, but reading them back through AddRuleContent keeps only the calculation.
        /// </summary>
        private AuthoritySchema.AuthorityRule CreateXmlRule(AuthorityRule rule)
        {
            return new AuthoritySchema.AuthorityRule
            {
                Name = rule.Name,
                Formula = CreateXmlFormula(rule.Formula),
                Calculation = rule.HasCalculation ? CreateXmlCalculation(rule.Calculation) : null,
                SubRules = rule.HasSubRules ? rule.SubRules.Select(CreateXmlRule).ToArray() : null
            };
        }

        private AuthoritySchema.AuthorityCalculation CreateXmlCalculation(AuthorityCalculation calculation)
        {
            return new AuthoritySchema.AuthorityCalculation
            {
                Currency = calculation.Currency,
                UnitRate = calculation.UnitRate,
                FixedCharges = calculation.FixedCharges,
                Formula = CreateXmlFormula(calculation.Formula)
            };
        }

        private AuthoritySchema.RuleFormula CreateXmlFormula(RuleFormula formula)
        {
            return new AuthoritySchema.RuleFormula
            {
                FormulaText = formula.FormulaText,
                OriginFormulaText = formula.OriginFormulaText,
                Parameters = formula.Parameters,
                UnknownParameters = formula.UnknownParameters
            };
        }
    }
}
