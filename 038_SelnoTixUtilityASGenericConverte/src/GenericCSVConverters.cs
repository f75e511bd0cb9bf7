/*
 * Builds two-way text converters that turn space-separated strings into aircraft lists, airport
 * lists, airport identifiers or plain words, and turn those values back into text. Each factory
 * returns an MGenericConverter built from two lambdas: the first parses a string into the value
 * and the second writes the value back as a string. The airport converters resolve codes through
 * the given IAirportManager, and the aircraft converters filter the given IMAircraftRepository.
 * Wildcard support rests on the private helpers at the end, which treat "*" and "#" the same way
 * and only at the start or end of a code.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Utility.ASGenericConverters
{
    /// <summary>
    /// Stateless factory class: each call builds a fresh converter that holds the repository or
    /// manager it was given.
    /// </summary>
    public static class GenericCSVConverters
    {
        public static MGenericConverter <IEnumerable<string>> GetStringListConverter()
        {
            return new MGenericConverter<IEnumerable<string>>(
                    str => {
                        // A null or empty input parses to null, not to an empty list.
                        if (String.IsNullOrEmpty(str))
                            return null;

                        // Consecutive spaces produce empty entries, so "a  b" parses to "a", "",
                        // "b".
                        return str.Split(' ');
                    },
                    strList => {
                        var outputStr = "";
                        foreach (var elem in strList)
                            outputStr += elem + " ";

                        // Trim removes the trailing space left by the loop, so ["a", "b"] formats
                        // as "a b".
                        return outputStr.Trim();
                    }
                );            
        }

        /// <summary>
        /// Each token is matched case-insensitively against the aircraft's TypeOfAircraft, so one
        /// token can match several aircraft.
        /// </summary>
        public static MGenericConverter<IEnumerable<IEAircraft>> GetTypeofAircraftConverter(IMAircraftRepository aircraftRepository)
        {
            return new MGenericConverter<IEnumerable<IEAircraft>>(
                    str => {
                        var aircraft = new List<IEAircraft>();
                        // A null input is not guarded here, unlike the nullable variant.
                        var TOAStrs = str.Split(' ');
                        foreach (var toaString in TOAStrs)
                        {
                            // Matches are appended per token, so a repeated token adds the same
                            // aircraft again. Aircraft with no ATCInfo or a blank type never
                            // match.
                            aircraft.AddRange(aircraftRepository.Where(a =>
                                a.ATCInfo != null &&
                                !String.IsNullOrWhiteSpace(a.ATCInfo.TypeOfAircraft) &&
                                a.ATCInfo.TypeOfAircraft.Equals(toaString, StringComparison.InvariantCultureIgnoreCase)
                                )
                            );
                        }
                        
                        return aircraft;
                    },
                    aircrafts => {
                        // One token is written per aircraft, so two aircraft of type "A" format as
                        // "A A" rather than "A".
                        var outputStr = "";
                        foreach (var aircraft in aircrafts)
                            outputStr += aircraft.ATCInfo.TypeOfAircraft + " ";

                        return outputStr.Trim();
                    }
                );
        }

        /// <summary>
        /// Differs from the converter above only in its edge cases. Empty input gives an empty
        /// list, a non-empty input with no matches gives null, and formatting null gives an empty
        /// string.
        /// </summary>
        public static MGenericConverter<IEnumerable<IEAircraft>> GetNullableTypeofAircraftConverter(IMAircraftRepository aircraftRepository)
        {
            return new MGenericConverter<IEnumerable<IEAircraft>>(
                    str => {
                        // Return empty list if string is empty.
                        if (String.IsNullOrEmpty(str))
                            return new List<IEAircraft>();

                        var aircraft = new List<IEAircraft>();
                        var TOAStrs = str.Split(' ');
                        foreach (var toaString in TOAStrs)
                        {
                            aircraft.AddRange(aircraftRepository.Where(a =>
                                a.ATCInfo != null &&
                                !String.IsNullOrWhiteSpace(a.ATCInfo.TypeOfAircraft) &&
                                a.ATCInfo.TypeOfAircraft.Equals(toaString, StringComparison.InvariantCultureIgnoreCase)
                                )
                            );
                        }

                        // Return null if no aircraft were found.
                        if (!aircraft.Any()) // if empty enumerable
                            return null;

                        // If aircraft ARE found, return the list
                        return aircraft;
                    },
                    aircrafts => {
                        // Guards the null that the parse side returns when nothing matched.
                        if (aircrafts == null)
                            return string.Empty;

                        var outputStr = "";
                        foreach (var aircraft in aircrafts)
                            outputStr += aircraft.ATCInfo.TypeOfAircraft + " ";

                        return outputStr.Trim();
                    }
                );
        }

        /// <summary>
        /// Parsing goes through GetAirportList, so it supports several codes and, if allowWildCards
        /// is set, wildcard patterns.
        /// </summary>
        public static MGenericConverter<List<IAirport>> GetAirportListConverter(IAirportManager airportManager, bool allowWildCards = false)
        {
            return new MGenericConverter<List<IAirport>>(
                    str => GetAirportList(str, airportManager, allowWildCards),
                    airports => {
                        var outputStr = "";
                        foreach (var airport in airports)
                            outputStr += airport.Identifier + " ";

                        // The result is not trimmed, so it ends with a space after the last
                        // identifier.
                        return outputStr;
                    }
                );            
        }

        /// <summary>
        /// Same parsing as the airport list converter, but keeps only each airport's Identifier.
        /// </summary>
        public static MGenericConverter<List<string>> GetAirportIdentifierListConverter(IAirportManager airportManager, bool allowWildCards = false)
        {
            return new MGenericConverter<List<string>>(
                    str => {
                        var stringList = new List<string>();
                        var airportList = GetAirportList(str, airportManager, allowWildCards);
                        stringList.AddRange(airportList.Select(airport => airport?.Identifier));
                        return stringList;
                    },
                    airports => {
                        var outputStr = "";
                        foreach (var airport in airports)
                            outputStr += airport + " ";

                        return outputStr;
                    }
                );            
        }

        /// <summary>
        /// Upper-cases the whole input and splits it on spaces. Each code is then resolved by its
        /// length: 3 characters as IATA, 4 as ICAO, any other length is dropped. Unresolved codes
        /// are skipped rather than added as null.
        /// </summary>
        public static List<IAirport> GetAirportList(string airportICAOCode, IAirportManager airportManager, bool allowWildCards = false)
        {
            var airportList = new List<IAirport>();

            if (!string.IsNullOrWhiteSpace(airportICAOCode))
            {
                var codes = airportICAOCode.ToUpperInvariant().Split(' ');
                foreach (var code in codes)
                {
                    IAirport airport = null;

                    // Empty tokens from repeated spaces are skipped here.
                    if (!string.IsNullOrWhiteSpace(code))
                    {
                        // Wildcard codes are only recognised when allowWildCards is true;
                        // otherwise "*ABC" has length 4 and is looked up as an ICAO code.
                        if (allowWildCards && DoesStringContainWildCards(code))
                        {
                            var searchString = code;
                            // A leading wildcard means a suffix search. For example, "*ABC"
                            // becomes "ABC" and adds every airport whose Identifier ends with
                            // "ABC".
                            if (DoesStringStartWithWildCards(code))
                            {
                                searchString = RemoveWildCardsFromString(code);
                                // GetAllAirports is queried again for each wildcard code.
                                var airports = airportManager.GetAllAirports().Where(a => a.Identifier.EndsWith(searchString));
                                airportList.AddRange(airports.ToList());
                            }

                            // A trailing wildcard means a prefix search. "*AB*" passes both checks
                            // and adds both the suffix and prefix matches, which can repeat
                            // airports. "**" takes only the first branch, where the empty search
                            // string matches every airport once.
                            if (DoesStringEndWithWildCards(code) && !DoesStringOnlyContainWildCards(code))
                            {
                                searchString = RemoveWildCardsFromString(code);
                                var airports = airportManager.GetAllAirports().Where(a => a.Identifier.StartsWith(searchString));
                                airportList.AddRange(airports.ToList());
                            }

                            // The wildcard code is handled; the codes after it are looked up too.
                            continue;
                        }

                        // A wildcard inside a code, such as "A*B", fails both branches above and
                        // adds nothing.
                        if (code.Length == 3)
                            airport = airportManager.GetAirportByIATA(code.ToUpperInvariant());
                        else if (code.Length == 4)
                            airport = airportManager.GetAirportByICAO(code.ToUpperInvariant());
                    }

                    // Lookups that return null are not added to the list.
                    if (airport != null)
                        airportList.Add(airport);
                }
            }

            return airportList;
        }

        /// <summary>
        /// Parses a single code by length; any length other than 3 or 4 yields null.
        /// </summary>
        public static MGenericConverter<IAirport> GetAirportConverter(IAirportManager airportManager)
        {
            return new MGenericConverter<IAirport>(
                    str => {
                        IAirport airport = null;
                        if (!String.IsNullOrWhiteSpace(str))
                        {
                            // Input is not trimmed, so " ABC" has length 4 and is sent to the ICAO
                            // lookup.
                            if (str.Length == 3)
                                airport = airportManager.GetAirportByIATA(str.ToUpperInvariant());
                            else if (str.Length == 4)
                                airport = airportManager.GetAirportByICAO(str.ToUpperInvariant());
                        }

                        return airport;
                    },
                    airport => airport.Identifier
                );           
        }

        /// <summary>
        /// Handles exactly one code, with wildcards always enabled. The input is not split, so
        /// "KAAA KBBB" has length 9 and yields an empty list.
        /// </summary>
        public static MGenericConverter<IEnumerable<string>> GetWildCardEnabledAirportIdentifierConverter(IAirportManager airportManager)
        {
            return new MGenericConverter<IEnumerable<string>>(
                    str => {
                        var listItems = new List<string>();

                        if (String.IsNullOrWhiteSpace(str))
                            return listItems;

                        // The search string is not upper-cased here, unlike in GetAirportList, so
                        // the StartsWith/EndsWith matching runs on the input as typed.
                        if (DoesStringContainWildCards(str))
                        {
                            var searchString = str;
                            // Same suffix and prefix rules as in GetAirportList: "*AB" matches
                            // identifiers ending in "AB", "AB*" matches those starting with "AB",
                            // and "*" alone matches every airport once.
                            if (DoesStringStartWithWildCards(str))
                            {
                                searchString = RemoveWildCardsFromString(str);
                                var airports = airportManager.GetAllAirports().Where(a => a.Identifier.EndsWith(searchString)).Select(a => a.Identifier);
                                listItems.AddRange(airports.ToList());
                            }
                            if (DoesStringEndWithWildCards(str) && !DoesStringOnlyContainWildCards(str))
                            {
                                searchString = RemoveWildCardsFromString(str);
                                var airports = airportManager.GetAllAirports().Where(a => a.Identifier.StartsWith(searchString)).Select(a => a.Identifier);
                                listItems.AddRange(airports.ToList());
                            }

                            return listItems;
                        }

                        // An unresolved 3- or 4-character code adds a null entry, because the
                        // lookup result goes through ?. before being added.
                        if (str.Length == 3)
                            listItems.Add(airportManager.GetAirportByIATA(str.ToUpperInvariant())?.Identifier);
                        else if (str.Length == 4)
                            listItems.Add(airportManager.GetAirportByICAO(str.ToUpperInvariant())?.Identifier);

                        return listItems;
                    },
                    airportIdentifiers => {
                        var outputStr = "";
                        foreach (var airport in airportIdentifiers)
                            outputStr += airport + " ";

                        // A null entry concatenates as an empty string, so Trim removes it when it
                        // is first or last, while a null in the middle leaves a double space.
                        return outputStr.Trim();
                    }
                );
        }

        /// <summary>
        /// True for codes made only of "*" and "#", such as "*#"; blank input returns false.
        /// </summary>
        private static bool DoesStringOnlyContainWildCards(string str)
        {
            if (String.IsNullOrWhiteSpace(str))
                return false;

            // Each wildcard character is removed; whatever remains means the code contains real
            // characters.
            var tempStr = str.Replace("*", "");
            tempStr = tempStr.Replace("#", "");

            return tempStr.Length == 0;
        }

        /// <summary>
        /// Ordinal search for either wildcard character anywhere in the string.
        /// </summary>
        private static bool DoesStringContainWildCards(string str)
        {
            if (String.IsNullOrWhiteSpace(str))
                return false;

            if (str.IndexOf("*", StringComparison.Ordinal) >= 0 || str.IndexOf("#", StringComparison.Ordinal) >= 0)
                return true;

            return false;
        }

        /// <summary>
        /// Used to choose the suffix search; blank input returns false.
        /// </summary>
        private static bool DoesStringStartWithWildCards(string str)
        {
            if (String.IsNullOrWhiteSpace(str))
                return false;

            if (str.StartsWith("*") || str.StartsWith("#"))
                return true;

            return false;
        }

        /// <summary>
        /// Used to choose the prefix search; blank input returns false.
        /// </summary>
        private static bool DoesStringEndWithWildCards(string str)
        {
            if (String.IsNullOrWhiteSpace(str))
                return false;

            if (str.EndsWith("*") || str.EndsWith("#"))
                return true;

            return false;
        }

        /// <summary>
        /// Removes every "*" and "#", including any in the middle, so "A*B" becomes "AB". Blank
        /// input is returned unchanged.
        /// </summary>
        private static string RemoveWildCardsFromString(string str)
        {
            if (String.IsNullOrWhiteSpace(str))
                return str;

            var replacedString = str.Replace("*", "");
            replacedString = replacedString.Replace("#", "");

            return replacedString;
        }        
    }
}
