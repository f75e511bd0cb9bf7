using System;
using System.Collections.Generic;

namespace SelnoTix.NavigationDatabase.Interfaces
{
    /// <summary>
    /// An airport of the navigation database, with its runways.
    /// </summary>
    public interface IAirport : IPoint, Identifiable<string>, IEquatable<IAirport>
    {
        string IATA { get; }
        bool IFR { get; }
        int LongestRunwayLength { get; }
        int AirportElevation { get; }
        List<IRunway> Runways { get; }
    }
}
