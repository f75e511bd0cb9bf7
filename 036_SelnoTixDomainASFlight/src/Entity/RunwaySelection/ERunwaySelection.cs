/*
 * Holds the runway chosen for one airport, the SID and STAR identifiers not to use, a report text
 * and the selection type. Identity and equality come only from the airport, through its own Equals
 * and GetIdentifier, so Airport must be non-null before either is called.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASFlight.Entity.RunwaySelection
{
  public class ERunwaySelection : IERunwaySelection, IEquatable<ERunwaySelection>, Identifiable<string>
  {
    public IAirport Airport { get; set; }
    public IRunway PreferredRunway { get; set; }
    public IEnumerable<string> NoUseSids { get; set; }
    public IEnumerable<string> NoUseStars { get; set; }

    public string RunwaySelectionReport { get; set; }

    public RunwaySelectionTypes RunwaySelectionType { get; set; }

    public bool Equals(ERunwaySelection other)
    {
      return Airport.Equals(other.Airport);
    }

    public string GetIdentifier()
    {
      return Airport.GetIdentifier();
    }
  }
}
