/*
 * Holds a rule's formula text, an origin text and two lists of parameter names, Parameters and
 * UnknownParameters. Empty is one shared instance with empty strings and arrays, and rules and
 * calculations use it in place of a null formula.
 */
namespace SelnoTix.OverflightCost.Core
{
    public class RuleFormula
    {
        public RuleFormula(string formula, string originFormula, string[] parameters, string[] unknownParameters)
        {
            FormulaText = formula;
            OriginFormulaText = originFormula;
            Parameters = parameters;
            UnknownParameters = unknownParameters;
        }

        public string FormulaText { get; private set; }

        public string OriginFormulaText { get; private set; }

        public string[] Parameters { get; private set; }

        public string[] UnknownParameters { get; private set; }

        public static readonly RuleFormula Empty = new RuleFormula(string.Empty, string.Empty, new string[0], new string[0]);
    }
}
