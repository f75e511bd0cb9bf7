using System.Collections.Generic;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.NavigationDatabase.Entity
{
    /// <summary>
    /// Airport that wraps its reference point and forwards the point members to it, like the
    /// other point entities; runways register themselves through AddRunway.
    /// </summary>
    public class EAirport : IAirport
    {
        private static int idCounter;

        private readonly IPoint m_Point;

        public EAirport(int id, IPoint point, bool ifr, string longestRunwayLength, AirportTypeEnum airportType, string airportElevation, bool isAirportOfEntry, string iata)
            : this(point, ifr, longestRunwayLength, airportType, airportElevation, isAirportOfEntry, iata)
        {
            Id = id;
        }

        public EAirport(IPoint point, bool ifr, string longestRunwayLength, AirportTypeEnum airportType, string airportElevation, bool isAirportOfEntry, string iata)
        {
            Id = idCounter++;
            m_Point = point;
            IFR = ifr;
            // Both texts hold whole numbers (runway length in hundreds of feet, elevation in
            // feet); text that does not parse reads as 0.
            int.TryParse(longestRunwayLength, out var length);
            LongestRunwayLength = length;
            int.TryParse(airportElevation, out var elevation);
            AirportElevation = elevation;
            AirportType = airportType;
            AirportOfEntry = isAirportOfEntry;
            IATA = iata;
            Runways = new List<IRunway>();
        }

        public int Id { get; private set; }
        public int PointId => m_Point.PointId;

        public string Identifier
        {
            get => m_Point.Identifier;
            set => m_Point.Identifier = value;
        }

        public string FIR
        {
            get => m_Point.FIR;
            set => m_Point.FIR = value;
        }

        public string UIR => m_Point.UIR;
        public ISphericalCoordinate Position => m_Point.Position;
        public string ICAO => m_Point.ICAO;

        public string Name
        {
            get => m_Point.Name;
            set => m_Point.Name = value;
        }

        public string Frequency => m_Point.Frequency;
        public double MagneticVariation => m_Point.MagneticVariation;
        public string MagneticVariationString => m_Point.MagneticVariationString;

        public string IATA { get; private set; }
        public bool IFR { get; private set; }
        public bool AirportOfEntry { get; private set; }
        public int LongestRunwayLength { get; private set; }
        public int AirportElevation { get; private set; }
        public AirportTypeEnum AirportType { get; private set; }
        public List<IRunway> Runways { get; private set; }

        public void AddRunway(IRunway runway)
        {
            Runways.Add(runway);
        }

        public string GetIdentifier()
        {
            return Identifier;
        }

        /// <summary>
        /// Airports are the same when their identifiers (ICAO codes) are.
        /// </summary>
        public bool Equals(IAirport other)
        {
            return other != null && Identifier == other.Identifier;
        }

        public void SetPosition(ISphericalCoordinate position)
        {
            m_Point.SetPosition(position);
        }

        public IPoint ClonePoint()
        {
            // Shallow copy: the clone shares the wrapped point and the runway list.
            return (IPoint)MemberwiseClone();
        }
    }
}
