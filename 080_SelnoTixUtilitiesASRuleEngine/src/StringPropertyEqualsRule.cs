using System.Linq;
using System;
using System.Linq.Expressions;

namespace SelnoTix.Utilities.ASRuleEngine
{
    /// <summary>
    /// The search value may hold a pattern. "$abc" and "abc#" match any specification value that
    /// starts with "abc". "ab*" matches only values of the same length that start with "ab", for
    /// example "abc" but not "abcd".
    /// </summary>
    public class StringPropertyEqualsRule<SpecificationType, SearchType> : PropertyRule<SpecificationType, SearchType>
    {
        private bool m_ignoreCase;
        private bool m_EnableWildsCards;
        private bool m_RemoveWhiteSpace;
        public StringPropertyEqualsRule(Func<SpecificationType, string> specProp, Func<SearchType, string> searchProp, EmptyAction emptyAction = EmptyAction.FalseOnEitherEmpty, bool ignoreCase = false, bool enableWildCards = true, string description = "", bool removeWhiteSpace = false) : base(specProp, searchProp, emptyAction, description)
        {
            this.m_ignoreCase = ignoreCase;
            this.m_RemoveWhiteSpace = removeWhiteSpace;
            this.m_EnableWildsCards = enableWildCards; 
        }

        protected override CheckMatchResult OnCheckMatch(object specValue, object searchValue)
        {
           string val1 = (string)searchValue ?? string.Empty;
           string val2 = (string)specValue ?? string.Empty;
            // With removeWhiteSpace, "AB 123" and "AB123" compare equal.
            if (this.m_RemoveWhiteSpace)
            {
                val1 = new string(val1.Where(c => !char.IsWhiteSpace(c)).ToArray());
                val2 = new string(val2.Where(c => !char.IsWhiteSpace(c)).ToArray());
            }
            // Both values are lowered with the invariant culture, so a pattern and its value
            // compare without case.
            if (this.m_ignoreCase)
            {
                val1 = val1.ToLowerInvariant();
                val2 = val2.ToLowerInvariant();
            }

            if (this.m_EnableWildsCards && (val1.EndsWith("#") || val1.EndsWith("*") || val1.StartsWith("$")))
            {
                if (val1.StartsWith("$"))
                {
                    // Search value is of form $text so sees else value starts with text
                    string textWithouWildCard = val1.Trim('$');
                    return new CheckMatchResult { Result = val2.StartsWith(textWithouWildCard) };
                }
                    

                if (val1.EndsWith("#"))
                {
                    // Search value is of form text# so sees else value starts with text
                    string textWithouWildCard = val1.Trim('#');
                    return new CheckMatchResult { Result = val2.StartsWith(textWithouWildCard) };
                }
                

                if (val1.EndsWith("*"))
                {
                    // Search value is of form text* so sees else value has the same length and starts with text
                    string textWithouWildCard = val1.Trim('*');
                    // The length check includes the "*", so each "*" stands for exactly one
                    // character position.
                    if (val1.Length == val2.Length)
                        return new CheckMatchResult { Result = val2.StartsWith(textWithouWildCard) };
                    else
                        return new CheckMatchResult { Result = false };
                }
                // This line cannot be reached, because the outer condition guarantees that one of
                // the three branches above returns.
                return new CheckMatchResult { Result = true }; // Since None of the cases matched return true
            }
            else
                return new CheckMatchResult { Result = val1.Equals(val2) };
        }
    }
}
