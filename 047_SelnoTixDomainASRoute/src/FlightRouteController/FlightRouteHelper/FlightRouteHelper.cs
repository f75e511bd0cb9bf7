/*
 * Parses and rewrites ATC route strings for the route entities: it splits a cleaned string into
 * upper-case items, tests and strips direct-to indicators, removes departure and destination
 * identifiers, and reads STAY tokens with their neighbouring points into EStay objects.
 * SetStayItems and RemoveDCTFromEndOfRoute write onto the route passed in, while the string
 * methods return new values. OutputRouteItemsToLog appends a one-line summary of a route to a log
 * file under the temp folder. FlightRouteHelperLocator holds the instance other code reaches
 * through its static Helper property, which stays null until something assigns it.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

using SelnoTix.Business.Logic.Aviation.Route;

using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.ASRoute.FlightRouteController.Resources;

using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;

namespace SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteHelper
{
    /// <summary>
    /// Holds no fields, so one instance can serve every route.
    /// </summary>
    public class FlightRouteHelper : IFlightRouteHelper
    {
        public EATCRouteItemCollection GetRouteItemsFromATCString(string atcRoute)
        {
            var routeItems = new EATCRouteItemCollection();

            // Cleaning runs before splitting, so leading speed/level data and "N0000 VFR" spacing
            // are dealt with first; an empty result gives an empty collection.
            string cleaned = CleanUpATCString(atcRoute);
            if(string.IsNullOrEmpty(cleaned))
            {
                return routeItems;
            }

            // Splitting on single spaces keeps empty entries, so two adjacent spaces produce an
            // item with an empty name. Example: "abc dct xyz" becomes ABC, DCT and XYZ.
            string[] atcRouteItems = cleaned.Split(" ".ToCharArray());
            routeItems.AddRange(atcRouteItems.Select(s => new EATCRouteItem
            {
                ItemName = s.ToUpperInvariant()
            }));

            return routeItems;
        }

        public bool DoesAtcRouteStartWithDirectLeg(string atcRoute)
        {
            if(string.IsNullOrEmpty(atcRoute))
            {
                return false;
            }

            // The route is upper-cased before the comparison, so "dct P1" also counts as starting
            // with a direct leg.
            return atcRoute.ToUpperInvariant().Trim().StartsWith(FlightRouteControllerTextResources.DCTString);
        }

        public bool DoesAtcRouteEndWithDirectLeg(string atcRoute)
        {
            if(string.IsNullOrEmpty(atcRoute))
            {
                return false;
            }

            // The route is only trimmed here; its case is compared as written.
            return atcRoute.Trim().EndsWith(FlightRouteControllerTextResources.DCTString);
        }

        public void OutputRouteItemsToLog(EFlightRoute flightRoute)
        {
            if(flightRoute == null || flightRoute.ATCRouteItems == null)
            {
				return;
            }

            // The message has the form "DEP-DEST SID: x-<items>STAR: y-Approach: z-". Both
            // airports must be set, since their identifiers are read without checks.
            var message = new StringBuilder(flightRoute.DepartureAirport.Airport.Identifier + "-" + flightRoute.DestinationAirport.Airport.Identifier + " ");
            if(flightRoute.SID != null)
            {
                string type;
                // A missed-approach wrapper in the SID slot is labelled MAP instead of SID.
                if(flightRoute.SID is MissedApproachWrapper)
                {
                    type = "MAP";
                }
                else
                {
                    type = "SID";
                }

                message.AppendFormat("{0}: {1}-", type, flightRoute.SID.Identifier);
            }

            message.Append(flightRoute.ATCRouteItems.AtcRouteItemsLogString());
            if(flightRoute.STAR != null)
            {
                message.AppendFormat("STAR: {0}-", flightRoute.STAR.Identifier);
            }

            if(flightRoute.Approach != null)
            {
                message.AppendFormat("Approach: {0}-", flightRoute.Approach.Identifier);
            }

            var messageString = message.ToString();

            // File.CreateText and File.AppendText do not create directories, so the SELNOTIX
            // folder under the temp path must already exist.
            string fileName = Path.Combine(Path.GetTempPath(), @"SELNOTIX\FlightRouteFactory.log");
            // The banner is written only when the file is new; later calls just append.
            if(!File.Exists(fileName))
            {
                using(StreamWriter file = File.CreateText(fileName))
                {
                    file.WriteLine("***************************************************");
                    file.WriteLine("FlightRouteFactoryLogFile");
                    file.WriteLine("***************************************************");
                }
            }

            using(StreamWriter file = File.AppendText(fileName))
            {
                // Drops the final character of the message, for example the trailing dash after
                // the approach identifier.
                file.WriteLine(messageString.Substring(0, messageString.Length - 1));
            }
        }
		
        /// <summary>
        /// Sets the stay items of the flight route from the STAY items in the ATC route.
        /// </summary>
        /// <param name="flightRoute">The flight route to set the stay items on</param>
        /// <param name="atcRoute">The ATC route to read the stay items from</param>
        public void SetStayItems(EFlightRoute flightRoute, string atcRoute)
        {
            var atcStayItems = new List<EStay>();

            if(!string.IsNullOrWhiteSpace(atcRoute))
            {
                // Tokens are split on single spaces; a token is treated as a stay if it contains
                // "STAY" anywhere.
                var splittedRoute = atcRoute.Split(' ');
                for(int i = 0; i < splittedRoute.Length; i++)
                {
                    var item = splittedRoute[i];

                    if(item.Contains("STAY"))
                    {
                        EStay stay = null;
                        int stayNumber;

                        // Short form: a five-character token such as STAY3 gives stay number 3
                        // from its last character and no duration.
                        if(item.Length == 5 &&
                           Int32.TryParse(item.Last().ToString(), out stayNumber))
                        {
                            stay = new EStay
                            {
                                StayNumber = stayNumber
                            };
                        }
                        else if(item.Length == 10 &&
                                item[5] == '/' &&
                                Int32.TryParse(item[4].ToString(), out stayNumber))
                        {
                            // Long form: a ten-character token like STAY2/0130 takes the number
                            // from its fifth character and reads the four digits after the slash
                            // as hours and minutes, here 1 h 30 min. If those digits do not parse,
                            // the stay keeps its number but gets no duration.
                            stay = new EStay
                            {
                                StayNumber = stayNumber
                            };

                            string durationString = item.Split('/')[1];
                            if(durationString.Length == 4)
                            {
                                int stayHour = 0;
                                int stayMinute = 0;

                                if(Int32.TryParse(durationString.Substring(0, 2), out stayHour) &&
                                   Int32.TryParse(durationString.Substring(2, 2), out stayMinute))
                                {
                                    stay.Duration = new TimeSpan(stayHour, stayMinute, 0);
                                }
                            }
                        }

                        // A stay needs a token on each side, so a STAY as the first or last token
                        // is dropped.
                        if(stay != null &&
                           ((i - 1) > -1) &&
                           ((i + 1) < splittedRoute.Length))
                        {
                            var fromItemName = splittedRoute[i - 1];
                            var toItemName = splittedRoute[i + 1];

                            // If a neighbour is VFR or IFR and another token lies beyond it, the
                            // marker is stored separately and the token beyond becomes the point.
                            // Example: "P1 VFR STAY1 IFR P2" gives From P1, FromIFRVFR VFR,
                            // ToIFRVFR IFR and To P2.
                            if((fromItemName.Equals("VFR", StringComparison.InvariantCultureIgnoreCase) ||
                                fromItemName.Equals("IFR", StringComparison.InvariantCultureIgnoreCase)) &&
                               ((i - 2) > -1))
                            {
                                stay.FromIFRVFR = new EATCRouteItem
                                {
                                    ItemName = fromItemName
                                };

                                stay.From = new EATCRouteItem
                                {
                                    ItemName = splittedRoute[i - 2]
                                };
                            }
                            else
                            {
                                stay.From = new EATCRouteItem
                                {
                                    ItemName = fromItemName
                                };
                            }

                            if((toItemName.Equals("VFR", StringComparison.InvariantCultureIgnoreCase) ||
                                toItemName.Equals("IFR", StringComparison.InvariantCultureIgnoreCase)) &&
                               ((i + 2) < splittedRoute.Length))
                            {
                                stay.ToIFRVFR = new EATCRouteItem
                                {
                                    ItemName = toItemName
                                };

                                stay.To = new EATCRouteItem
                                {
                                    ItemName = splittedRoute[i + 2]
                                };
                            }
                            else
                            {
                                stay.To = new EATCRouteItem
                                {
                                    ItemName = toItemName
                                };
                            }

                            // A stay whose resolved From or To is itself a STAY token, as with two
                            // adjacent stays, is not recorded.
                            if(!stay.To.ItemName.Contains("STAY") &&
                               !stay.From.ItemName.Contains("STAY"))
                            {
                                atcStayItems.Add(stay);
                            }
                        }
                    }
                }
            }

            // The list is always replaced, so a route without stays ends up with an empty list
            // rather than keeping earlier items.
            flightRoute.ATCStayItems = atcStayItems;
        }

        /// <summary>
        /// Sets the duration of a stay in an ATC route.
        /// </summary>
        /// <param name="atcRoute">The ATC route to set the stay duration in.</param>
        /// <param name="time">The time of the stay in hhMM format.</param>
        /// <returns>The updated ATC route with the stay duration set.</returns>
        public static string SetStayDurationInATCRoute(string atcRoute, string time)
        {
            var result = atcRoute;

            if(!string.IsNullOrEmpty(time) &&
               !string.IsNullOrEmpty(atcRoute) &&
               atcRoute.Contains("STAY"))
            {
                // Only the first token containing STAY is changed, because the loop breaks after
                // it.
                foreach(var atcItem in atcRoute.Split(' '))
                {
                    if(atcItem.Contains("STAY"))
                    {
                        var staySplit = atcItem.Split('/');
                        // Example with time 0230: "STAY1" becomes "STAY1/0230" and "STAY1/0100"
                        // becomes "STAY1/0230". string.Replace changes every occurrence of the old
                        // text in the whole route, not just that token.
                        var oldStay = staySplit.Length > 1
                                          ? String.Format("{0}/{1}", staySplit[0], staySplit[1])
                                          : staySplit[0];
                        result = atcRoute.Replace(oldStay
                                                  , String.Format("{0}/{1}", staySplit[0], time));
                        break;
                    }
                }
            }
            return result;
        }

        public string GetFirstPointId(EFlightRoute flightRoute, bool flightRouteContainsSid, bool flightRouteContainsStar)
        {
            // Without parsed items the result is an empty string; otherwise the item collection
            // picks the point, given whether a SID and a STAR are present.
            if(flightRoute.ATCRouteItems == null)
            {
                return string.Empty;
            }

            return flightRoute.ATCRouteItems.GetFirstPointId(flightRouteContainsSid, flightRouteContainsStar);
        }

        public string GetLastPointId(EFlightRoute flightRoute, bool flightRouteContainsSid, bool flightRouteContainsStar)
        {
            // Mirrors GetFirstPointId, returning an empty string when the route has no parsed
            // items.
            if(flightRoute.ATCRouteItems == null)
            {
                return string.Empty;
            }

            return flightRoute.ATCRouteItems.GetLastPointId(flightRouteContainsSid, flightRouteContainsStar);
        }

        /// <summary>
        /// Removes the Direct-To indicator from the start of an ATC route string.  Performs no action if the
        /// route does not start with a Direct-To indicator.
        /// </summary>
        /// <param name="atcRoute">String containing the original ATC route</param>
        /// <returns>The ATC route string with a preceeding Direct-To indicator removed</returns>
        public string RemoveDCTFromStartOfAtcRoute(string atcRoute)
        {
            if(string.IsNullOrEmpty(atcRoute))
            {
                return string.Empty;
            }

            // When the trimmed route starts with the indicator, the rest is returned trimmed, so
            // "DCT P1 P2" gives "P1 P2". Otherwise the input is returned unchanged, including its
            // surrounding whitespace.
            string trimmedRoute = atcRoute.Trim();
            if(trimmedRoute.StartsWith(FlightRouteControllerTextResources.DCTString))
            {
                return trimmedRoute.Substring(FlightRouteControllerTextResources.DCTString.Length).Trim();
            }
            else
            {
                return atcRoute;
            }
        }

        /// <summary>
        /// Removes the Direct-To indicator from the end of a given flight route.  Performs no action if the
        /// route does not end with a Direct-To indicator
        /// </summary>
        /// <param name="flightRoute">The flight route from which to remove the ending Direct-To indicator</param>
        public void RemoveDCTFromEndOfRoute(EFlightRoute flightRoute)
        {
            if(flightRoute == null)
            {
                return;
            }

			// Both the route string and the last parsed item must show a direct leg. Only the item
			// collection is shortened; the ATCRoute string is left as it was.
			if (flightRoute.ATCRoute.Trim().EndsWith(FlightRouteControllerTextResources.DCTString) &&
				flightRoute.ATCRouteItems != null &&
				flightRoute.ATCRouteItems.IsLastItemDCT())
            {
				flightRoute.ATCRouteItems.RemoveLast();
            }
        }

        public string RemoveCityPair(IAirport departureAirport, IAirport destinationAirport, string atcRoute)
        {
            var resultString = atcRoute;

            var itemList = atcRoute.Split(' ').ToList();
            if(itemList.Count < 1)
            {
                return resultString;
            }

            // Comparisons ignore case and look only at the first and last tokens. Example: "abcd
            // P1 wxyz" with departure ABCD and destination WXYZ yields "P1".
            if(string.Equals(departureAirport.Identifier, itemList[0], StringComparison.InvariantCultureIgnoreCase))
            {
                itemList.RemoveAt(0);
            }

            // If the only token matched the departure, the list is now empty and the destination
            // check is skipped.
            if(itemList.Count > 0 &&
               string.Equals(destinationAirport.Identifier, itemList[itemList.Count - 1], StringComparison.InvariantCultureIgnoreCase))
            {
                itemList.RemoveAt(itemList.Count - 1);
            }

            resultString = string.Join(" ", itemList);

            return resultString;
        }

        /// <summary>
        /// Converts the raw ATC string into a clean one.  Removes speed and FL information from the start
        /// of an ATC string, and converts "VFR [WPT] N0000VFR" points with VFR at the start or end.
        /// </summary>
        /// <param name="atcString">ATC string to clean</param>
        /// <returns>Cleaned ATC string</returns>
        private string CleanUpATCString(string atcString)
        {
            var items = new List<EATCRouteItem>();
            var cleanedString = atcString;
            // A leading "VFR " (upper case and followed by a space) is cut off before the speed
            // and level data are removed.
            if(cleanedString.StartsWith("VFR "))
            {
                items.Add(new EATCRouteItem
                {
                    ItemName = "VFR"
                });

                cleanedString = cleanedString.Substring(4);
            }

            cleanedString = Parsing.RemoveSpeedFlightlevelFromStartOfAtcString(cleanedString);

            // Only the first match of N plus four digits followed by VFR is handled. At the very
            // start it becomes plain VFR; elsewhere the space is removed, so "P1 N0120 VFR"
            // becomes "P1 N0120VFR" and stays one item when split. Replace changes every
            // occurrence of the matched text.
            var regEx = new Regex("[N][0-9]{4}\\s?VFR");
            var match = regEx.Match(cleanedString);
            if(match.Success)
            {
                if(match.Index == 0)
                {
                    cleanedString = cleanedString.Replace(match.Value, "VFR");
                }
                else
                {
                    cleanedString = cleanedString.Replace(match.Value, match.Value.Replace(" ", ""));
                }
            }

            return cleanedString;
        }
    }

    /// <summary>
    /// Process-wide holder for the helper. The factory calls through it, so it must be assigned
    /// before routes are built, and assigning it changes the helper for every caller.
    /// </summary>
    public static class FlightRouteHelperLocator
    {
        public static IFlightRouteHelper Helper
        {
            get;
            set;
        }
    }
}
