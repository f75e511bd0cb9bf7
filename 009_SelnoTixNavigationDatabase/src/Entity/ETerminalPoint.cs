/*
 * Wraps an IPoint as a terminal-area point tied to an EAirport, forwarding identifier, FIR, UIR,
 * position, ICAO, name, frequency and magnetic variation to the wrapped point. It adds its own Id,
 * a free-route-airspace status and a free-text PointType. SetPosition is the only member that
 * raises PropertyChanged.
 */
using System.ComponentModel;
using System.Runtime.CompilerServices;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.NavigationDatabase.Annotations;

namespace SelnoTix.NavigationDatabase.Entity
{
    public class ETerminalPoint : IPoint, INotifyPropertyChanged
    {
        #region constants

        /// <summary>
        /// Fixed labels for NDB, VHF navaid and waypoint terminal points; nothing in this class
        /// assigns them, so PointType holds whatever the caller sets.
        /// </summary>
        public const string TerminalNdbTypeString = "NDB Navaid";
        public const string TerminalVhfTypeString = "VHF Navaid";
        public const string TerminalWaypointTypeString = "Waypoint";

        #endregion

        #region construction

        public ETerminalPoint(int id, IPoint point, EAirport airport)
        {
            // Takes the id as given and leaves the static counter unchanged.
            Id = id;
            m_Point = point;
            Airport = airport;
        }

        public ETerminalPoint(IPoint point, EAirport airport)
        {
            // Assigns the current static counter value and then advances it, so ids are
            // consecutive across all ETerminalPoint objects made this way.
            Id = idCounter++;
            m_Point = point;
            Airport = airport;
        }

        #endregion construction

        #region IPoint

        public string Identifier
        {
            get
            {
                return m_Point.Identifier;
            }
            set
            {
                // Writes are dropped when no point is wrapped.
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
                // FIR is the only getter here that falls back to an empty string when no point is
                // wrapped.
                return m_Point?.FIR ?? "";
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

        public string UIR
        {
            get
            {
                return m_Point.UIR;
            }
        }

        public ISphericalCoordinate Position
        {
            get
            {
                return m_Point.Position;
            }
        }

        public string ICAO
        {
            get
            {
                return m_Point.ICAO;
            }
        }

        public int Id { get; private set; }

        public int PointId
        {
            get
            {
                return m_Point.PointId;
            }
        }

        public EAirport Airport { get; set; }


        public double MagneticVariation 
        {
            get {return m_Point.MagneticVariation;}
        }

        public string MagneticVariationString 
        {
            get {return m_Point.MagneticVariationString;}
        }
        
        public void SetPosition(ISphericalCoordinate position)
        {
            m_Point.SetPosition(position);
            // The change happens inside the wrapped point rather than in a property of this class,
            // so the event names "Position" explicitly instead of relying on the caller name.
            OnPropertyChanged("Position");
        }

        public IPoint ClonePoint()
        {
            // Shallow copy typed as IPoint: the copy keeps the same wrapped point and Airport, so
            // position or name changes through either one affect both.
            return (IPoint)this.MemberwiseClone();
        }

        public string Frequency
        {
            get
            {
                return m_Point.Frequency;
            }
        }
 
        #endregion IPoint

        public string Name
        {
            get
            {
                return m_Point.Name;
            }
            set
            {
                m_Point.Name = value;
            }
        }
        public EPoint.FRAStatusType FreeRouteAirspaceStatus { get; set; }
 
        public string PointType { get; set; }

        #region events

        public event PropertyChangedEventHandler PropertyChanged;

        [NotifyPropertyChangedInvocator]
        protected virtual void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        #endregion events

        #region state

        private static int idCounter;
        private IPoint m_Point;

        #endregion state
    }
}
