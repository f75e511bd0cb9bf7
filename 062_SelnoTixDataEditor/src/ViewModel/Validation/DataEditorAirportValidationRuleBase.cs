/*
 * Checks airport codes with the airport manager. A plain value of three characters is looked up as
 * an IATA code and one of four as an ICAO code. When wildcards are allowed, '*' stands for one
 * character, and a leading or trailing '#' stands for any run of characters. IsAirportIdentifier
 * passes wildcard values to IsAirportIdentifierOrWildCardMatch, which picks the single or multi
 * matcher. Each matcher scans GetAllAirports for any airport that fits. Exceptions from the
 * manager are not caught here and reach the subclasses' Validate methods.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;
using SelnoTix.DataEditor.ViewModel.DataEditorItems;
using SelnoTix.Domain.ASInterfaces.Enums;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASStringUtility;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal abstract class DataEditorAirportValidationRuleBase : DataEditorValidationRule
    {
        private const string SingleCharWildCard = "*";

        private const string MultiCharWildCard = "#";


        public DataEditorAirportValidationRuleBase(IAirportManager airportManager)
        {
            AirportManager = airportManager;
        }


        private IAirportManager AirportManager { get; }

        /// <summary>
        /// With acceptWildCards false, a value holding '*' or '#' goes to the plain lookup
        /// unchanged.
        /// </summary>
        protected bool IsAirportIdentifier(string value, bool acceptWildCards = false)
        {
            if(string.IsNullOrEmpty(value))
            {
                return false;
            }

            if(acceptWildCards && DoesValueContainWildCard(value))
            {
                return IsAirportIdentifierOrWildCardMatch(value);
            }

            if(value.Length != 3 && value.Length != 4)
            {
                return false;
            }

            // For example, 'LHR' goes to the IATA lookup and 'EGLL' goes to the ICAO lookup.
            if (value.Length == 3)
            {
                return IsValidAirportIATAIdentifier(value);
            }

            return value.Length == 4 && IsValidAirportICAOIdentifier(value);
        }

        private bool DoesValueContainWildCard(string value)
        {
            return DoesValueContainSingleCharWildCard(value) || DoesValueContainMultiCharWildCard(value);
        }

        private bool DoesValueContainSingleCharWildCard(string value)
        {
            return value.Contains("*");
        }

        private bool DoesValueContainMultiCharWildCard(string value)
        {
            return value.Contains("#");
        }

        /// <summary>
        /// '*' is tested first, so a value holding both wildcards takes the single-character path.
        /// A value with no wildcard falls back to IsAirportIdentifier with acceptWildCards false,
        /// which cannot loop back here.
        /// </summary>
        protected bool IsAirportIdentifierOrWildCardMatch(string value)
        {
            if(string.IsNullOrEmpty(value))
            {
                return false;
            }

            if(!DoesValueContainWildCard(value))
            {
                return IsAirportIdentifier(value);
            }

            if(!DoesValueContainSingleCharWildCard(value))
            {
                return IsAirportIdentifierMultiWildCardMatch(value);
            }

            return IsAirportIdentifierSingleWildCardMatch(value);
        }

        /// <summary>
        /// The wildcard counts as one of the characters. A three-character value is matched against
        /// IATA codes and a four-character value against airport Identifier values.
        /// </summary>
        protected bool IsAirportIdentifierSingleWildCardMatch(string value)
        {
            if(string.IsNullOrEmpty(value))
            {
                return false;
            }

            if(value.Length != 3 && value.Length != 4)
            {
                return false;
            }

            if (value.Length == 3)
            {
                return IsValidAirportIATAIdentifierWithSingleCharWildCard(value);
            }

            return value.Length == 4 && IsValidAirportICAOIdentifierWithSingleCharWildCard(value);
        }

        protected bool IsAirportIdentifierMultiWildCardMatch(string value)
        {
            if(string.IsNullOrEmpty(value))
            {
                return false;
            }
            // Every '#' is removed, so '#LL' searches for codes ending in 'LL' and 'EG#' for codes
            // starting with 'EG'. A value like 'E#L', with '#' only in the middle, fails. A lone
            // '#' leaves an empty string, which every code ends with, so it passes whenever any
            // airport exists.
            var valueWithoutWildCards = value.Replace(MultiCharWildCard, string.Empty);
            if(value.StartsWith("#"))
            {
                return IsValidAirportIdentifierEnding(valueWithoutWildCards);
            }

            if(value.EndsWith("#"))
            {
                return IsValidAirportIdentifierStart(valueWithoutWildCards);
            }

            return false;
        }

        private bool IsValidAirportICAOIdentifier(string value)
        {
            return AirportManager.GetAirportByICAO(value) != null;
        }

        private bool IsValidAirportICAOIdentifierWithSingleCharWildCard(string value)
        {
            // Escaping first keeps other regex characters literal; the escaped '*' is then swapped
            // for '.'. For example, 'EG*L' becomes 'EG\*L' and then 'EG.L'.
            var regexPattern = Regex.Escape(value).Replace(Regex.Escape(SingleCharWildCard), ".");
            return AirportManager.GetAllAirports().Any(a => Regex.IsMatch(a.Identifier, regexPattern));
        }

        private bool IsValidAirportIATAIdentifier(string value)
        {
            return AirportManager.GetAirportByIATA(value) != null;
        }

        private bool IsValidAirportIATAIdentifierWithSingleCharWildCard(string value)
        {
            var regexPattern = Regex.Escape(value).Replace(Regex.Escape(SingleCharWildCard), ".");
            return AirportManager.GetAllAirports().Any(a => Regex.IsMatch(a.IATA, regexPattern));
        }

        private bool IsValidAirportIdentifierEnding(string value)
        {
            // Both the Identifier and the IATA code are tested, so a suffix of either kind of code
            // counts.
            return AirportManager.GetAllAirports().Any(a => a.Identifier.EndsWith(value) || a.IATA.EndsWith(value));
        }

        private bool IsValidAirportIdentifierStart(string value)
        {
            return AirportManager.GetAllAirports().Any(a => a.Identifier.StartsWith(value) || a.IATA.StartsWith(value));
        }
    }
}
