using System;
using System.Linq.Expressions;

namespace SelnoTix.Utilities.ASRuleEngine
{
    /// <summary>
    /// Negation of the wildcard string match. It is true when the specification value does not fit
    /// the search pattern. Example: the pattern "ab*" against "abcd" gives true, because the
    /// lengths differ.
    /// </summary>
    public class StringPropertyNotEqualsRule<SpecificationType, SearchType> : PropertyRule<SpecificationType, SearchType>
    {
        private readonly bool mIgnoreCase;
        private readonly bool mEnableWildsCards;

        public StringPropertyNotEqualsRule(Func<SpecificationType, string> specProp, Func<SearchType, string> searchProp, EmptyAction emptyAction = EmptyAction.FalseOnEitherEmpty, bool ignoreCase = false, bool enableWildCards = true, string description = "") : base(specProp, searchProp, emptyAction, description)
        {
            this.mIgnoreCase = ignoreCase;
            this.mEnableWildsCards = enableWildCards;
        }

        protected override CheckMatchResult OnCheckMatch(object specValue, object searchValue)
        {
            string val1 = (string)searchValue ?? string.Empty;
            string val2 = (string)specValue ?? string.Empty;
            if (this.mIgnoreCase)
            {
                val1 = val1.ToLowerInvariant();
                val2 = val2.ToLowerInvariant();
            }

            if (this.mEnableWildsCards && (val1.EndsWith("#") || val1.EndsWith("*") || val1.StartsWith("$")))
            {
                if (val1.StartsWith("$"))
                {
                    // Search value is of form $text so sees else value starts with text
                    string textWithouWildCard = val1.Trim('$');
                    return new CheckMatchResult { Result = !val2.StartsWith(textWithouWildCard) };
                }

                if (val1.EndsWith("#"))
                {
                    // Search value is of form text# so sees else value starts with text
                    string textWithouWildCard = val1.Trim('#');
                    return new CheckMatchResult { Result = !val2.StartsWith(textWithouWildCard) };
                }


                if (val1.EndsWith("*"))
                {
                    // Search value is of form text* so sees else value has the same length and starts with text
                    string textWithouWildCard = val1.Trim('*');
                    if (val1.Length == val2.Length)
                        return new CheckMatchResult { Result = !val2.StartsWith(textWithouWildCard) };
                    else
                        return new CheckMatchResult { Result = true };
                }

                // This line cannot be reached, because one of the three branches above always
                // returns.
                return new CheckMatchResult { Result = false }; // Since None of the cases matched return false
            }
            else
                return new CheckMatchResult { Result = !val1.Equals(val2) };
        }
    }
}
