/*
 * Maps validation rule keys, given singly or as a comma-separated list, to
 * DataEditorValidationRule objects. The rule table is built on first use, with one shared instance
 * per key. Rules that need them get the airport and navigation managers passed to the constructor.
 * GetValidationRule looks up one key in any letter case by lower-casing it. GetValidationRules
 * splits a key list and keeps only the keys that resolve.
 */
using System;
using System.Collections.Generic;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.NavigationDatabase.Route;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    public class ValidationRulesFactory
    {
        private const string ValidationRuleKeySeparator = ",";
        /// <summary>
        /// Null until ValidationRuleCollection is first read; after that every lookup returns the
        /// same rule instances, so all callers share them.
        /// </summary>
        private Dictionary<string, DataEditorValidationRule> _validationRuleCollection;

        /// <summary>
        /// Kept so that the lazily built table can hand them to the airport and FIR rules.
        /// </summary>
        private IAirportManager AirportManager { get; }
        private INavigationManager NavigationManager { get; }

        public ValidationRulesFactory(IAirportManager airportManager, INavigationManager navigationManager)
        {
            this.AirportManager = airportManager;
            this.NavigationManager = navigationManager;
        }

        private Dictionary<string, DataEditorValidationRule> ValidationRuleCollection
        {
            get
            {
                // Lookups lower-case the incoming key, so a rule is found only if its Key is lower
                // case, as the keys shown here are. Two rule classes with the same Key would make
                // this initializer throw on first access.
                return _validationRuleCollection ?? (_validationRuleCollection = new Dictionary<string, DataEditorValidationRule>
                {
                    {
                        DataEditorIsNumericValidationRule.Key,
                        new DataEditorIsNumericValidationRule()
                    },
                    {
                        DataEditorIsNumericLargerThanZeroValidationRule.Key,
                        new DataEditorIsNumericLargerThanZeroValidationRule()
                    },
                    {
                        DataEditorIsBoolValidationRule.Key,
                        new DataEditorIsBoolValidationRule()
                    },
                    {
                        DataEditorIsWeekdayListValidationRule.Key,
                        new DataEditorIsWeekdayListValidationRule()
                    },
                    {
                        DataEditorIsValidAirportValidationRule.Key,
                        new DataEditorIsValidAirportValidationRule(AirportManager)
                    },
                    {
                        DataEditorIsValidAirportWithWildCardsValidationRule.Key,
                        new DataEditorIsValidAirportWithWildCardsValidationRule(AirportManager)
                    },
                    {
                        DataEditorIsValidAirportListValidationRule.Key,
                        new DataEditorIsValidAirportListValidationRule(AirportManager)
                    },
                    {
                        DataEditorIsValidAirportListWithWildCardsValidationRule.Key,
                        new DataEditorIsValidAirportListWithWildCardsValidationRule(AirportManager)
                    },
                    {
                        DataEditorIsValidDateValidationRule.Key,
                        new DataEditorIsValidDateValidationRule()

                    },
                    {
                        DataEditorIsValidTimeValidationRule.Key,
                        new DataEditorIsValidTimeValidationRule()
                    },
                    {
                        DataEditorIsValidCruiseProfileValidationRule.Key,
                        new DataEditorIsValidCruiseProfileValidationRule()
                    },
                    {
                        DataEditorIsValidAFTNAddressValidationRule.Key,
                        new DataEditorIsValidAFTNAddressValidationRule()
                    },
                    {
                        DataEditorIsValidAFTNAddressListValidationRule.Key,
                        new DataEditorIsValidAFTNAddressListValidationRule()
                    },
                    {
                        DataEditorIsValidFIRValidationRule.Key,
                        new DataEditorIsValidFIRValidationRule(NavigationManager)
                    },
                    {
                        DataEditorIsValidFIRWithWildCardsValidationRule.Key,
                        new DataEditorIsValidFIRWithWildCardsValidationRule(NavigationManager)
                    },
                    {
                        DataEditorIsValidFIRListValidationRule.Key,
                        new DataEditorIsValidFIRListValidationRule(NavigationManager)
                    },
                    {
                        DataEditorIsValidFIRListWithWildCardsValidationRule.Key,
                        new DataEditorIsValidFIRListWithWildCardsValidationRule(NavigationManager)
                    },
                    {
                        DataEditorIsValidEmailValidationRule.Key,
                        new DataEditorIsValidEmailValidationRule()
                    },
                    {
                        DataEditorIsValidEmailListValidationRule.Key,
                        new DataEditorIsValidEmailListValidationRule()
                    },
                    {
                        DataEditorIsValidNextLegPolicyRule.Key,
                        new DataEditorIsValidNextLegPolicyRule()
                    },
                });
            }
        }

        public DataEditorValidationRule GetValidationRule(string validationRuleKey)
        {
            // ToLowerInvariant needs a non-null key; an unknown key returns null rather than
            // throwing.
            string lowKeyKey = validationRuleKey.ToLowerInvariant();
            if (!ValidationRuleCollection.ContainsKey(lowKeyKey))
            {
                return null;
            }

            return ValidationRuleCollection[lowKeyKey];
        }

        public List<DataEditorValidationRule> GetValidationRules(string validationRuleKeys)
        {
            List<DataEditorValidationRule> resultingValidationRules = new List<DataEditorValidationRule>();

            List<string> validationRuleKeyList = new List<string>();
            // A string without a comma becomes a one-item list; otherwise every comma-separated
            // piece is looked up in order.
            if (validationRuleKeys.Contains(ValidationRuleKeySeparator))
            {
                // Pieces are not trimmed, so in isvalidtime, isweekdaylist the second piece keeps
                // its leading space, matches no Key and is dropped.
                validationRuleKeyList.AddRange(validationRuleKeys.Split(ValidationRuleKeySeparator.ToCharArray()));
            }
            else
            {
                validationRuleKeyList.Add(validationRuleKeys);
            }

            // Input order is kept: isvalidweightunit,ISWEEKDAYLIST gives the weight unit rule
            // first, then the weekday rule, with the upper-case key folded to lower case.
            foreach (string validationRuleKey in validationRuleKeyList)
            {
                DataEditorValidationRule validationRule = GetValidationRule(validationRuleKey);
                // Unknown keys are skipped silently, so the result may be shorter than the key
                // list or empty, and a key listed twice adds the same instance twice.
                if (validationRule != null)
                {
                    resultingValidationRules.Add(validationRule);
                }
            }

            return resultingValidationRules;
        }
    }
}
