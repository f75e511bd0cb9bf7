/*
 * Wraps an IPoint and passes most point data through to it, adding a waypoint type, a usage
 * category, a free-route status and an Id. The Identifier and FIR setters do nothing when no point
 * is wrapped, and the FIR getter falls back to an empty string. Every other member reads or writes
 * the wrapped point directly. Only SetPosition raises PropertyChanged, and Ids come from a static
 * counter shared by all instances.
 */
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.NavigationDatabase.Annotations;
using System.Runtime.CompilerServices;

namespace SelnoTix.NavigationDatabase.Entity
{
    public class EWaypoint : IPoint, INotifyPropertyChanged
    {
        /// <summary>
        /// HighAltitude is 0 and each later value adds one, so a usage integer of 2 casts to
        /// LowAltitude.
        /// </summary>
        public enum WaypointUsageType
        {
            HighAltitude = 0,
            RNAV_HighAltitude,
            LowAltitude,
            RNAV_LowAltitude,
            TerminalOnly,
            RNAV,
            Unknown,
            Mixed
        }

        /// <summary>
        /// Advanced by both constructors, so it counts every waypoint built, not only those given
        /// automatic Ids.
        /// </summary>
        private static int idCounter;

        public int Id { get; private set; }

        private IPoint m_Point;
        public string Identifier
        {
            get
            {
                return m_Point.Identifier;
            }
            set
            {
                if (m_Point != null)
                {
                    m_Point.Identifier = value;
                }
            }
        }
        public string FIR
        {
            get
            {
                return m_Point != null ? m_Point.FIR : "";
            }
            set
            {
                if (m_Point == null)
                    return;
                m_Point.FIR = value;
            }
        }
        public string UIR { get { return m_Point.UIR; } }

        public ISphericalCoordinate Position { get { return m_Point.Position; } }
        public string ICAO { get { return m_Point.ICAO; } }
        public int PointId { get { return m_Point.PointId; } }

        public double MagneticVariation { get { return m_Point.MagneticVariation; } }
        public string MagneticVariationString { get { return m_Point.MagneticVariationString; } }

        public void SetPosition(ISphericalCoordinate position)
        {
            m_Point.SetPosition(position);

            // The name is passed explicitly because CallerMemberName would otherwise supply
            // "SetPosition".
            OnPropertyChanged("Position");
        }

        /// <summary>
        /// Provides a clone of the IPoint.  Does not clone the IDENTIFIER
        /// </summary>
        /// <returns></returns>
        public IPoint ClonePoint() { return (IPoint)MemberwiseClone(); }

        public string Frequency { get { return m_Point.Frequency; } }
        public string Name { get { return m_Point.Name; } set { m_Point.Name = value; } }

        public EPoint.FRAStatusType FreeRouteAirspaceStatus { get; set; }
        /// <summary>
        /// Id comes from the caller, yet the shared counter still advances. For example, with the
        /// counter at 5, passing id 100 sets Id to 100 and leaves the counter at 6.
        /// </summary>
        public EWaypoint(int id, IPoint point, string waypointType, int usageType)
        {
            Id = id;
            idCounter++;
            m_Point = point;
            WaypointType = waypointType;
            UsageType = (WaypointUsageType)usageType;
        }

        public EWaypoint(IPoint point, string waypointType, int usageType)
        {
            m_Point = point;
            // Post-increment: with the counter at 0, this waypoint gets Id 0 and the counter
            // becomes 1.
            Id = idCounter++;
            WaypointType = waypointType;
            UsageType = (WaypointUsageType)usageType;
        }

        public string WaypointType { get; set; }
        public WaypointUsageType UsageType { get; set; }

        public event PropertyChangedEventHandler PropertyChanged;

        [NotifyPropertyChangedInvocator]
        protected virtual void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            // The null-conditional call skips raising the event when no handler is attached.
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Sets the Magnetic Variation value.  Should only be called from the front-end app.
        /// Does nothing if the wrapped point is not an EPoint.
        /// </summary>
        /// <param name="value"></param>
        public void SetMagneticVariation(double value)
        {
            // The as cast yields null for any other IPoint, so the call is skipped.
            var ep = m_Point as EPoint;
            ep?.SetMagneticVariation(value);
        }
        /// <summary>
        /// Makes a shallow copy.  Does not preserve unique Ids.
        /// </summary>
        /// <returns></returns>
        public EWaypoint Clone()
        {
            // The clone keeps the same m_Point reference and Id, so changes made through either
            // object show in both.
            return (EWaypoint)MemberwiseClone();
        }
    }
}
