using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives.Angles;
using SelnoTix.Utility.ASUnits.Length;
using System;

namespace SelnoTix.NavigationDatabase.Entity
{
    /// <summary>
    /// Runway that wraps its threshold point and forwards the point members to it. Only FIR and the
    /// Identifier setter guard against a null point; every other forwarded member throws when the
    /// point is null.
    /// </summary>
    public class ERunway : IPoint, IRunway
    {
        /// <summary>
        /// Id counter.
        /// </summary>
        private static int idCounter = 0;

        /// <summary>
        /// M_ point
        /// </summary>
        private IPoint m_Point;

        /// <summary>
        /// Gets a numeric identifier for the runway.
        /// </summary>
        public int Id { get; private set; }

        /// <summary>
        /// Gets the identifier.
        /// </summary>
        public string Identifier
        {
            get
            {
                return m_Point.Identifier;
            }
            set
            {
                // A null point makes the setter ignore the value, while the getter above would
                // throw.
                if (m_Point != null)
                {
                    m_Point.Identifier = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the FIR, which is empty when there is no point.
        /// </summary>
        public string FIR
        {
            get
            {
                if (m_Point == null)
                {
                    return "";
                }
                else
                {
                    return m_Point.FIR;
                }
            }
            set
            {
                if (m_Point == null)
                {
                    return;
                }
                m_Point.FIR = value;
            }
        }

        /// <summary>
        /// Gets the UI r.
        /// </summary>
        public string UIR
        {
            get
            {
                return m_Point.UIR;
            }
        }

        /// <summary>
        /// Gets the position.
        /// </summary>
        public ISphericalCoordinate Position
        {
            get
            {
                // Fixed by the wrapped point; SetPosition refuses every change.
                return m_Point.Position;
            }
        }

        /// <summary>
        /// Gets the ICAO.
        /// </summary>
        public string ICAO
        {
            get
            {
                return m_Point.ICAO;
            }
        }

        /// <summary>
        /// Gets or sets the airport.
        /// </summary>
        public IAirport Airport { get; set; }

        /// <summary>
        /// Gets or sets the bearing.
        /// </summary>
        public ASAngle Bearing { get; set; }

        /// <summary>
        /// Gets or sets the true bearing.
        /// </summary>
        public ASAngle TrueBearing { get; set; }

        /// <summary>
        /// Gets the magnetic bearing.
        /// </summary>
        public ASAngle MagneticBearing
        {
            get
            {
                // Bearing is stored as magnetic, so the magnetic view returns it unchanged.
                return Bearing;
            }
        }

        /// <summary>
        /// Gets or sets the length.
        /// </summary>
        public ASLength Length { get; set; }

        /// <summary>
        /// Gets the point id.
        /// </summary>
        public int PointId
        {
            get
            {
                return m_Point.PointId;
            }
        }

        /// <summary>
        /// Gets the frequency.
        /// </summary>
        /// <value>
        /// The frequency.
        /// </value>
        public string Frequency
        {
            get { return m_Point.Frequency; }
        }


        /// <summary>
        /// Gets the magnetic variation.
        /// </summary>
        public double MagneticVariation
        {
            get
            {
                return m_Point.MagneticVariation;
            }
        }

        /// <summary>
        /// Gets the magnetic variation string.
        /// </summary>
        public string MagneticVariationString
        {
            get
            {
                return m_Point.MagneticVariationString;
            }
        }

        public string Name
        {
            get => m_Point.Name;
            set => m_Point.Name = value;
        }

        /// <summary>
        /// Sets the position; not supported for runways.
        /// </summary>
        /// <param name="position">The position.</param>
        public void SetPosition(ISphericalCoordinate position)
        {
            // Position belongs to the shared point, so a runway never moves on its own.
            throw new NotSupportedException();
        }

        /// <summary>
        /// Clones the point.
        /// </summary>
        public IPoint ClonePoint()
        {
            // Shallow copy: the clone shares m_Point, Airport and the angle objects, and keeps the
            // same Id.
            return (IPoint)MemberwiseClone();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ERunway"/> class.
        /// </summary>
        /// <param name="point">The point.</param>
        /// <param name="airport">The airport.</param>
        /// <param name="bearing">The bearing.</param>
        /// <param name="length">The length.</param>
        public ERunway(IPoint point, EAirport airport, double bearing, double length)
        {
            // The counter is static and not thread-safe; ids are unique only within one process
            // and only with single-threaded construction.
            Id = idCounter++;
            m_Point = point;
            Airport = airport;
            Bearing = new ASAngle(bearing, AngleSystemType.Degree);
            // True bearing is magnetic bearing plus variation. For example, 270 with a variation
            // of 2 gives 272. The variation is read through the point, so point must be non-null
            // here.
            TrueBearing = new ASAngle(bearing + MagneticVariation, AngleSystemType.Degree);
            // The length argument is taken as feet.
            Length = ASLength.Create<Feet>(length);
            // Registration happens last, so the airport receives a fully set-up runway. A null
            // airport throws only after the id has been used.
            airport.AddRunway(this);
        }
    }
}
