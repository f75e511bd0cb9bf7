/*
 * Models a runway for runway analysis. It wraps a navigation point for the name, identifiers,
 * position and magnetic variation, and holds distances, headings and surface data as settable
 * properties. The constructor wraps the bearing as degrees, derives the true bearing from it and
 * stores the length in feet.
 */
using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Primitives.Angles;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.NavigationDatabase.Entity;

namespace SelnoTix.Domain.ASRWAnalysis.Entity.Runway_Types
{
    public class EAnalysisEnabledRunway : IEAnalysisEnabledRunway
    {
        public ASLength ElevatedPosition { get; }
        public ASLength ASDA { get; set; }
        public string DPText { get; set; }
        public ASLength EndElevation { get; set; }
        public ASLength LDA { get; set; }
        /// <summary>
        /// LandingLength and MagneticBearing are aliases of LDA and Bearing, not separate values.
        /// </summary>
        public ASLength LandingLength { get { return LDA; } }
        public ASAngle MagneticHeading { get; set; }
        public string RunwaySpeed { get; set; }
        public string RunwayType { get; set; }
        public ASAngle Slope { get; set; }
        public ASLength Stopway { get; set; }
        public ASLength TODA { get; set; }
        public ASLength TORA { get; set; }
        public ASLength Length { get; set; }
        public IAirport Airport { get; set; }
        public ASAngle Bearing { get; set; }
        public ASAngle TrueBearing { get; set; }
        /// <summary>
        /// The Identifier and FIR setters skip a null point and FIR's getter returns an empty
        /// string for it; the other point-backed members read m_Point directly.
        /// </summary>
        public double MagneticVariation { get { return m_Point.MagneticVariation; } }
        public string Name { get { return m_Point.Name; } set { m_Point.Name = value; } }
        public ISphericalCoordinate Position { get { return m_Point.Position; } }
        public int Id { get; private set; }
        public string Identifier { get { return m_Point.Identifier; } set { if (m_Point != null) m_Point.Identifier = value; } }
        public string FIR { get { return (m_Point != null ? m_Point.FIR : ""); } set { if (m_Point != null) m_Point.FIR = value; } }
        public string UIR { get { return m_Point.UIR; } }
        public string ICAO { get { return m_Point.ICAO; } }
        public ASAngle MagneticBearing { get { return Bearing; } }

        private IPoint m_Point;

        public int PointId { get { return m_Point.PointId; } }
        public string MagneticVariationString { get { return m_Point.MagneticVariationString; } }
        public string Frequency { get { return m_Point.Frequency; } }

        public EAnalysisEnabledRunway(IPoint point, IAirport airport, double bearing, double length)
        {
            m_Point = point;
            Airport = airport;
            Bearing = new ASAngle(bearing, AngleSystemType.Degree);
            // The point's magnetic variation is added to the given bearing, so 90 with a variation
            // of 3 gives 93 degrees. The sum is not wrapped, so 358 plus 5 gives 363.
            TrueBearing = new ASAngle(bearing + MagneticVariation, AngleSystemType.Degree);
            // The length argument is interpreted as feet.
            Length = ASLength.Create<Feet>(length);
        }

        public void SetPosition(ISphericalCoordinate position)
        {
            // The position comes from the wrapped point and cannot be replaced here.
            throw new NotSupportedException();
        }
    }
}
