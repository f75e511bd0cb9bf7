/*
 * Holds an ATC route string with its departure and destination airports, plus optional SID, STAR
 * and approach wrappers and flags that force them into the route. SplitAtcRouteIntoRouteParts
 * turns the route text into tokens, and LastPart uses that split to return the final token.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.NavigationDatabase.Route
{
  public class Route
  {
    public const string IFRChangeSpeedFlightlevelBlockPattern = @"[N|M|K]\d{3,4}\s?([F|S]\d{3,4})\s?IFR";
    public const string VFRSpeedFlightlevelBlockPattern = @"[N|M|K]\d{3,4}\s?VFR";

    public const string DCTString = "DCT";

    public string AtcRoute { get; private set; }

    public string DepartureAirport { get; private set; }

    public string DestinationAirport { get; private set; }


    public Route(string atcRoute, string departureAirport, string destinationAirport)
    {
      AtcRoute = atcRoute;
      DepartureAirport = departureAirport;
      DestinationAirport = destinationAirport;
    }

    public ISidStarWrapper Star { get; set; }

    public ISidStarWrapper Approach { get; set; }

    public ISidStarWrapper Sid { get; set; }

    public bool ForceUseStarInATCRoute { get; set; }

    public bool ForceUseSidInATCRoute { get; set; }

    public string LastPart
    {
      get
      {
        var routeParts = SplitAtcRouteIntoRouteParts(AtcRoute);
        // An empty or null route yields no parts, so LastPart returns String.Empty rather than
        // throwing from Last().
        return !routeParts.Any() ? String.Empty : routeParts.Last();
      }
    }

    public List<string> SplitAtcRouteIntoRouteParts(string atcRoute)
    {
      if (string.IsNullOrEmpty(atcRoute))
      {
        return new List<string>();
      }

      // A slash-prefixed speed/level/IFR block is removed before splitting, e.g. "ABC/N0450F350
      // IFR DEF" becomes "ABC DEF", so the block never becomes a token of its own.
      if (Regex.IsMatch(atcRoute, @"\/" + IFRChangeSpeedFlightlevelBlockPattern))
      {
        atcRoute = Regex.Replace(atcRoute, @"\/" + IFRChangeSpeedFlightlevelBlockPattern, string.Empty);
      }

      // Splitting on single spaces with RemoveEmptyEntries keeps runs of spaces from producing
      // empty tokens.
      var routeParts = atcRoute.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).ToList();

      // Only a slash after the first character is cut, e.g. "EGLL/27R" becomes "EGLL"; a token
      // starting with "/" is kept whole.
      if (routeParts.Any() && routeParts.First().IndexOf("/", StringComparison.Ordinal) > 0)
      {
        routeParts[0] = routeParts[0].Substring(0, routeParts[0].IndexOf("/", StringComparison.Ordinal));
      }

      // Only one leading and one trailing DCT is dropped, so "DCT DCT X" still keeps its second
      // DCT.
      if (routeParts.Any() && routeParts.First() == DCTString)
      {
        routeParts.RemoveAt(0);
      }

      if (routeParts.Any() && routeParts.Last() == DCTString)
      {
        routeParts.RemoveAt(routeParts.Count() - 1);
      }

      return routeParts;
    }
  }
}
