using NavLookup;
using System;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Controller.FlightDataController.ExtensionMethods
{
    public static class AirportExtentionMethods
    {
        #region Public Methods

        /// <summary>
        /// Checks for string matches in the airport identifier, name abd iata code and returns a weight based on the length of the string passed in the search.
        /// If the length is 1 or 2 characters, we just search identifier and iata code to optimize performance.
        /// </summary>
        public static int SearchStringMatchWeight(this IAirport airport, string SearchCriteria)
        {
            int result = 999;
            if(SearchCriteria.Length == 1 || SearchCriteria.Length == 2)
            {
                if(airport.Identifier.StartsWith(SearchCriteria))
                {
                    //Very likely the user search an airport based on the identifier start.
                    return SearchCriteria.Length == 1 && !airport.Name.StartsWith(SearchCriteria) ? 1 : 0;
                }
                if(airport.Name.StartsWith(SearchCriteria))
                {
                    //The user might search an airport based on the name start. Identifier start first and then name start.
                    return SearchCriteria.Length == 1 ? 0 : 1;
                }
                if (airport.IATA != null && airport.IATA.StartsWith(SearchCriteria))
                {
                    //The user might search an airport based on the iata start. Identifier start first and then iata start.
                    return 2;
                }
            }
            // Three characters are read first as an exact IATA code, then as an identifier prefix,
            // then as a name prefix.
            if (SearchCriteria.Length == 3)
            {
                if(airport.IATA != null && airport.IATA == SearchCriteria)
                {
                    return 0;
                }
                if (airport.Identifier.StartsWith(SearchCriteria))
                {
                    return 1;
                }
                if (airport.Name.StartsWith(SearchCriteria))
                {
                    return 2;
                }
            }
            // Four characters are read first as an exact identifier, then as a name prefix.
            if (SearchCriteria.Length == 4)
            {
                if (airport.Identifier == SearchCriteria)
                {
                    return 0;
                }
                if (airport.Name.StartsWith(SearchCriteria))
                {
                    return 1;
                }
            }
            // Longer text is matched only against the start of the name. An empty string matches
            // nothing and returns 999.
            if (SearchCriteria.Length > 4)
            {
                if (airport.Name.StartsWith(SearchCriteria))
                {
                    return 0;
                }
            }

            return result;
        }
        #endregion
    }
}
