/*
 * Groups an airport with its runways and, keyed by runway identifier, the SID and STAR identifiers
 * not to be used from that runway. The add methods create the list and dictionaries on first use,
 * so each starts null until something is added. Equality and the identifier come from the airport
 * alone, so Airport must be set before either is called.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASFlight.Entity.RunwaySelection
{
  public class EAirportRunwayCollection : IEquatable<EAirportRunwayCollection>, Identifiable<string>
  {
    public IAirport Airport { get; set; }
    public IEnumerable<IRunway> Runways { get; set; }
    public IDictionary<string, List<string>> NoUseSids { get; set; }
    public IDictionary<string, List<string>> NoUseStars { get; set; }
    public RunwayCollectionTypes RunwayCollectionType { get; set; }

    public void AddRunway(IRunway runway)
    {
      if (runway == null) return;
      if (Runways == null)
        Runways = new List<IRunway>();
      ((List<IRunway>)Runways).Add(runway);
    }

    public void AddNoUseSids(string runwayIdentifier, IEnumerable<string> sidIdentifierList)
    {
      // A null or empty list returns before the dictionary is touched, so no runway key is created
      // without entries.
      if (sidIdentifierList == null || !sidIdentifierList.Any()) return;
      if (runwayIdentifier == null) return;
      if (NoUseSids == null)
        NoUseSids = new Dictionary<string, List<string>>();
      if (!NoUseSids.ContainsKey(runwayIdentifier))
        NoUseSids.Add(runwayIdentifier, new List<string>());
      var sidIdentifierlist = NoUseSids[runwayIdentifier];
      foreach (var sidIdentifier in sidIdentifierList.ToList())
      {
        // A null or empty identifier ends the whole call, not just that item: ["A","","B"] adds
        // only "A". Duplicates are not filtered.
        if (string.IsNullOrEmpty(sidIdentifier)) return;
        sidIdentifierlist.Add(sidIdentifier);
      }
    }

    public void AddNoUseStars(string runwayIdentifier, IEnumerable<string> starIdentifierList)
    {
      if (starIdentifierList == null || !starIdentifierList.Any()) return;
      if (runwayIdentifier == null) return;
      if (NoUseStars == null)
        NoUseStars = new Dictionary<string, List<string>>();
      if (!NoUseStars.ContainsKey(runwayIdentifier))
        NoUseStars.Add(runwayIdentifier, new List<string>());
      var starIdentifierlist = NoUseStars[runwayIdentifier];
      // Follows the same rules as AddNoUseSids, including stopping at the first null or empty
      // identifier.
      foreach (var starIdentifier in starIdentifierList.ToList())
      {
        if (string.IsNullOrEmpty(starIdentifier)) return;
        starIdentifierlist.Add(starIdentifier);
      }
    }

    public bool Equals(EAirportRunwayCollection other)
    {
      return Airport.Equals(other.Airport);
    }

    public string GetIdentifier()
    {
      return Airport.GetIdentifier();
    }
  }
}
