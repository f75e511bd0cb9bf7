using System;
using System.Collections.Generic;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.NavigationDatabase.Interfaces
{
    /// <summary>
    /// Airport of the navigation database, keyed by its ICAO identifier.
    /// </summary>
    public interface IAirport : Identifiable<string>, IEquatable<IAirport>
    {
        string Identifier { get; }
        string IATA { get; }
        string Name { get; }
        string FIR { get; }
        ISphericalCoordinate Position { get; }
        double MagneticVariation { get; }
        bool IFR { get; }
        List<IRunway> Runways { get; }
    }
}
