/*
 * Checks FIR identifiers against the airspaces in the navigation manager's repository. A plain
 * value must be four characters long and equal some airspace's AirspaceIdentifier. When wildcards
 * are allowed, '*' stands for one character of a four-character value, and a leading or trailing
 * '#' stands for any run of characters. IsFIRIdentifier sends wildcard values to
 * IsFIRIdentifierOrWildCardMatch, which chooses the single or multi matcher, and each matcher
 * scans all airspaces.
 */
using System.Linq;
using System.Text.RegularExpressions;
using SelnoTix.NavigationDatabase.Route;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal abstract class DataEditorFIRValidationRuleBase : DataEditorValidationRule
    {
        private const string SingleCharWildCard = "*";

        private const string MultiCharWildCard = "#";


        public DataEditorFIRValidationRuleBase(INavigationManager navigationManager)
        {
            NavigationManager = navigationManager;
        }


        private INavigationManager NavigationManager { get; }

        protected bool IsFIRIdentifier(string value, bool acceptWildCards = false)
        {
            if (string.IsNullOrEmpty(value))
            {
                return false;
            }

            // Without acceptWildCards, '*' and '#' get no special meaning and are compared
            // literally.
            if (acceptWildCards && DoesValueContainWildCard(value))
            {
                return IsFIRIdentifierOrWildCardMatch(value);
            }

            // Length is tested first, so the repository scan runs only for four-character values.
            return value.Length == 4 && IsValidFIRIdentifier(value);
        }

        private bool DoesValueContainWildCard(string value)
        {
            return DoesValueContainSingleCharWildCard(value) || DoesValueContainMultiCharWildCard(value);
        }

        private bool DoesValueContainSingleCharWildCard(string value)
        {
            return value.Contains(SingleCharWildCard);
        }

        private bool DoesValueContainMultiCharWildCard(string value)
        {
            return value.Contains(MultiCharWildCard);
        }

        protected bool IsFIRIdentifierOrWildCardMatch(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return false;
            }

            // '*' wins when both wildcards appear. A value with no wildcard goes to the multi
            // matcher and returns false there.
            return DoesValueContainSingleCharWildCard(value) ? IsFIRIdentifierSingleWildCardMatch(value) : IsFIRIdentifierMultiWildCardMatch(value);
        }

        protected bool IsFIRIdentifierSingleWildCardMatch(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return false;
            }

            // The '*' fills one position, so 'ED*A' is four characters long and is matched as the
            // pattern 'ED.A'.
            if (value.Length != 4)
            {
                return false;
            }

            return IsValidFIRIdentifierWithSingleCharWildCard(value);
        }

        protected bool IsFIRIdentifierMultiWildCardMatch(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return false;
            }

            // Every '#' is removed before the search. '#AA' looks for identifiers ending in 'AA',
            // and 'ED#' looks for ones starting with 'ED'. A '#' only inside the value reaches the
            // final false.
            if (value.StartsWith(MultiCharWildCard))
            {
                return IsValidFIRIdentifierEnding(value.Replace(MultiCharWildCard,string.Empty));
            }

            if (value.EndsWith(MultiCharWildCard))
            {
                return IsValidFIRIdentifierStart(value.Replace(MultiCharWildCard, string.Empty));
            }

            return false;
        }

        private bool IsValidFIRIdentifier(string value)
        {
            // String equality is ordinal and case-sensitive, so 'edgg' does not match 'EDGG'.
            return NavigationManager.Repository.Airspaces.AsEnumerable().Any(a => a.AirspaceIdentifier == value);
        }

        private bool IsValidFIRIdentifierWithSingleCharWildCard(string value)
        {
            var regexPattern = Regex.Escape(value).Replace(Regex.Escape(SingleCharWildCard), ".");
            return NavigationManager.Repository.Airspaces.AsEnumerable().Any(a => Regex.IsMatch(a.AirspaceIdentifier, regexPattern));
        }

        private bool IsValidFIRIdentifierEnding(string value)
        {
            return NavigationManager.Repository.Airspaces.AsEnumerable().Any(a => a.AirspaceIdentifier.EndsWith(value));
        }

        private bool IsValidFIRIdentifierStart(string value)
        {
            return NavigationManager.Repository.Airspaces.AsEnumerable().Any(a => a.AirspaceIdentifier.StartsWith(value));
        }
    }
}
