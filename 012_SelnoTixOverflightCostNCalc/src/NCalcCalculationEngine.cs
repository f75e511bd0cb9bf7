/*
 * Turns an authority's rule tree into a deferred numeric result. Execute chooses the calculation
 * at once, but evaluates its formula only when the returned delegate runs, reading context
 * parameters at that time. Every formula is parsed into a fresh NCalc Expression.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using NCalc;
using SelnoTix.OverflightCost.Core;

namespace SelnoTix.OverflightCost.NCalc
{
    /// <summary>
    /// Formula engine of the calculator: walks the authority's rule tree in order, takes the first
    /// rule whose condition formula holds (an empty formula always holds) down to a calculation, and
    /// evaluates that calculation's formula with NCalc. Formula parameters are read from the context;
    /// functions that NCalc does not know are handed to the registered custom function evaluators.
    /// </summary>
    public class NCalcCalculationEngine : ICalculationEngine
    {
        /// <summary>
        /// Keyed by each evaluator's Name, ignoring case; two names that differ only in case make
        /// ToDictionary throw.
        /// </summary>
        private readonly Dictionary<string, IFunctionEvaluator> functionEvaluators;

        public NCalcCalculationEngine(IEnumerable<IFunctionEvaluator> functionEvaluators = null)
        {
            // A null argument gives an empty map, so formulas can then call only NCalc's built-in
            // functions.
            this.functionEvaluators = (functionEvaluators ?? Enumerable.Empty<IFunctionEvaluator>())
                .ToDictionary(x => x.Name, StringComparer.OrdinalIgnoreCase);
        }

        public IRuleSelectionResult Execute(ICalculationExecutionContext context)
        {
            // A null authority counts as having no rules and leads to the empty result.
            foreach (var rule in context.Authority?.RootRules ?? new AuthorityRule[0])
            {
                var calculation = SelectCalculation(rule, context);
                if (calculation != null)
                {
                    return new DelegateRuleSelectionResult(calculation,
                        () => Convert.ToDouble(Evaluate(calculation.Formula, context), CultureInfo.InvariantCulture));
                }
            }
            return DelegateRuleSelectionResult.Empty;
        }

        private AuthorityCalculation SelectCalculation(AuthorityRule rule, ICalculationExecutionContext context)
        {
            // A blank or whitespace condition passes; otherwise its result must convert to true,
            // or the whole subtree is skipped.
            if (!string.IsNullOrWhiteSpace(rule.Formula.FormulaText)
                && !Convert.ToBoolean(Evaluate(rule.Formula, context), CultureInfo.InvariantCulture))
            {
                return null;
            }
            if (rule.HasCalculation)
            {
                return rule.Calculation;
            }
            // Sub-rules are tried depth-first in order, and the first one that yields a
            // calculation wins.
            foreach (var subRule in rule.SubRules)
            {
                var calculation = SelectCalculation(subRule, context);
                if (calculation != null)
                {
                    return calculation;
                }
            }
            return null;
        }

        private object Evaluate(RuleFormula formula, ICalculationExecutionContext context)
        {
            var expression = new Expression(formula.FormulaText, CultureInfo.InvariantCulture);
            expression.EvaluateParameter += (name, args) => args.Result = context.GetParameterValue(name);
            expression.EvaluateFunction += (name, args) =>
            {
                // Names with no registered evaluator leave the result unset, so NCalc can fall
                // back to its built-in functions.
                if (functionEvaluators.TryGetValue(name, out var evaluator))
                {
                    // Arguments are evaluated eagerly and in order before the evaluator sees them.
                    var values = new object[args.Parameters.Count];
                    for (int i = 0; i < values.Length; i++)
                    {
                        values[i] = args.Parameters.Evaluate(i);
                    }
                    args.Result = evaluator.Evaluate(values, context);
                }
            };
            return expression.Evaluate();
        }
    }
}
