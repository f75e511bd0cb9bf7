/*
 * Presents an NDB navaid as an IPoint by wrapping another point and forwarding the point members
 * to it, while keeping its own Id, NavAidClass and free route airspace status. Setters for
 * Identifier, Name and FIR write into the wrapped point, and FrequencyValue turns the stored
 * frequency text into a number.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.NavigationDatabase.Entity
{
    /// <summary>
    /// NDB navaid that wraps its point and forwards the point members to it.
    /// </summary>
    public class ENDBNavaid : IPoint
    {
        private readonly IPoint m_Point;

        public ENDBNavaid(int id, IPoint point, string navAidClass)
        {
            Id = id;
            m_Point = point;
            NavAidClass = navAidClass;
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
            // Only FIR tolerates a null wrapped point, reading "" and ignoring writes; every other
            // member dereferences m_Point and throws when it is null.
            get => m_Point?.FIR ?? "";
            set
            {
                if (m_Point != null)
                {
                    m_Point.FIR = value;
                }
            }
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

        /// <summary>
        /// The frequency in kHz, as stored (e.g. "3520" gives 352.0); an empty or unreadable text
        /// gives PositiveInfinity, like EVHFNavaid.
        /// </summary>
        public double FrequencyValue
        {
            get
            {
                // TryParse uses the current culture, so a decimal separator in the text is read by
                // local rules.
                if (string.IsNullOrEmpty(m_Point.Frequency) || !double.TryParse(m_Point.Frequency, out var value))
                {
                    return double.PositiveInfinity;
                }
                return value / 10;
            }
        }

        public double MagneticVariation => m_Point.MagneticVariation;
        public string MagneticVariationString => m_Point.MagneticVariationString;

        public string NavAidClass { get; set; }
        public EPoint.FRAStatusType FreeRouteAirspaceStatus { get; set; }

        public void SetPosition(ISphericalCoordinate position)
        {
            m_Point.SetPosition(position);
        }

        public IPoint ClonePoint()
        {
            // MemberwiseClone is shallow, so the clone shares m_Point; setting Identifier or Name
            // on the clone also changes the original's point.
            return (IPoint)MemberwiseClone();
        }
    }
}
