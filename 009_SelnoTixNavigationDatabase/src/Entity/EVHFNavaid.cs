/*
 * Represents a VHF navaid as a wrapper over an IPoint, forwarding the shared point data and adding
 * a navaid type, power range, airport, collocation and free-text info. The constructors turn an
 * integer code into VHFType by a plain cast, so 0 is DME and 13 is Unknown; other integers are
 * stored as unnamed enum values. FrequencyValue parses the stored frequency text into a number.
 * SetMagneticVariation reaches the wrapped point only when it is an EPoint. Identifier, FIR, Name
 * and SetPosition raise PropertyChanged.
 */
using System.ComponentModel;
using System.Runtime.CompilerServices;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.NavigationDatabase.Annotations;

namespace SelnoTix.NavigationDatabase.Entity
{
    public class EVHFNavaid : IPoint, INotifyPropertyChanged
    {
        #region enums

        public enum VHFPowerRange
        {
            Terminal,
            LowAltitude,
            HighAltitude,
            Undefined,
            ILSTACAN
        }

        public enum VHFType
        {
            DME,
            TACAN,
            MILTACAN,
            ILSDME,
            MLSDMEN,
            MLSDMEP,
            VOR,
            ILS,
            TAC,
            TVOR,
            VORTAC,
            VORDME,
            TACANVOR,
            Unknown
        }

        #endregion enums

        #region construction

        public EVHFNavaid(int id, IPoint point, int type)
        {
            // Keeps the given id and advances the static counter by one, whatever the id's value.
            Id = id;
            IdCounter++;
            m_Point = point;
            Type = (VHFType) type;
        }

        public EVHFNavaid(IPoint point, int type)
        {
            m_Point = point;
            // Assigns the current static counter value and then advances it.
            Id = IdCounter++;
            Type = (VHFType) type;
        }

        #endregion construction

        #region IPoint

        public int Id { get; private set; }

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
                // Raised even when no point is wrapped and the write was dropped.
                OnPropertyChanged();
            }
        }

        public string FIR
        {
            get
            {
                return m_Point?.FIR ?? "";
            }
            set
            {
                // With no wrapped point the setter returns before notifying, so no event is
                // raised.
                if (m_Point == null)
                {
                    return;
                }
                m_Point.FIR = value;
                OnPropertyChanged();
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

        public int PointId
        {
            get
            {
                return m_Point.PointId;
            }
        }

        public VHFType Type { get; set; }
        /// <summary>
        /// Set independently of Type; nothing in this class derives one from the other.
        /// </summary>
        public bool isVOR { get; set; }
        public EAirport Airport { get; set; }

        public string Frequency
        {
            get
            {
                return m_Point.Frequency;
            }
        }

        //  If there is no Frequency value to return, return an out of limits
        //  value (infinity).

        public double FrequencyValue
        {
            get
            {
                if (string.IsNullOrEmpty(m_Point.Frequency))
                {
                    // Positive infinity compares greater than every finite frequency, so navaids
                    // with no frequency sort last in ascending order.
                    return double.PositiveInfinity;
                }

                double frequencyValue;

                // double.TryParse uses the current culture's number format, and text it cannot
                // parse also gives infinity.
                if (!double.TryParse(m_Point.Frequency, out frequencyValue))
                {
                    return double.PositiveInfinity;
                }
                // Divides the stored text by 100; for example, "11370" gives 113.7.
                return (double)frequencyValue/100;
            }
        }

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
            // The change happens in the wrapped point rather than in a property of this class, so
            // the event names "Position" explicitly.
            OnPropertyChanged("Position");
        }

        public IPoint ClonePoint()
        {
            return (IPoint)this.MemberwiseClone();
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
                OnPropertyChanged();
            }
        }

        public EPoint.FRAStatusType FreeRouteAirspaceStatus { get; set; }
        public VHFPowerRange PowerRange { get; set; }
        public string AdditionalInfo { get; set; }
        public string Collocation { get; set; }

        #region events

        public event PropertyChangedEventHandler PropertyChanged;

        [NotifyPropertyChangedInvocator]
        protected virtual void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            if (PropertyChanged != null) PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        #endregion events

        public void SetMagneticVariation(double value)
        {
            // Only an EPoint exposes a magnetic variation setter; for any other IPoint, or no
            // point, the call does nothing.
            EPoint internalPointAsEPoint = m_Point as EPoint;
            if (internalPointAsEPoint == null)
            {
                return;
            }
            internalPointAsEPoint.SetMagneticVariation(value);
        }

        #region state

        /// <summary>
        /// Static, so one counter is shared by all EVHFNavaid instances; both constructors advance
        /// it.
        /// </summary>
        private static int IdCounter;

        private IPoint m_Point;
        
        #endregion state

        public EVHFNavaid Clone()
        {
            // Shallow copy: the clone shares the wrapped point and the event subscribers, so
            // Identifier, FIR or Name changes through it also change the original's data and reach
            // the original's listeners.
            return (EVHFNavaid)this.MemberwiseClone();
        }
    }
}
