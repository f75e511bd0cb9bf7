/*
 * Wraps an IPoint as one point of a SID or STAR procedure, adding altitude constraint strings, a
 * description code and a leg type. Most point data (identifier, FIR, UIR, position, ICAO, name,
 * frequency, magnetic variation) is read through to the wrapped point. The null-guarded getters
 * fall back to empty strings, null or -1 when no point is wrapped. Each instance gets its Id
 * either from a static counter shared by all ESIDSTARPoint objects or from the caller, so the two
 * ways of numbering can be mixed. Replacing Point is the only change that raises PropertyChanged.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.NavigationDatabase.Annotations;


namespace SelnoTix.NavigationDatabase.Entity
{
    public class ESIDSTARPoint : ISIDSTARPoint, INotifyPropertyChanged
    {
        #region Construction

        /// <summary>
        /// Auto-numbers the point by taking the current static counter value and then advancing it,
        /// so points built this way get consecutive ids, starting at 0 in a fresh process unless
        /// the id-taking constructor has already lifted the counter.
        /// </summary>
        public ESIDSTARPoint(IPoint point, string alttype, string alt, string alt2, string descCode)
        {
            DescCode = descCode;
            Point = point;

            AltitudeType = alttype;
            Altitude = alt;
            Altitude2 = alt2;

            Id = idCounter++;
        }

        public ESIDSTARPoint(int id, IPoint point, string alttype, string alt, string alt2, string descCode)
        {
            DescCode = descCode;
            Point = point;
            AltitudeType = alttype;
            Altitude = alt;
            Altitude2 = alt2;

            this.Id = id;
            // Raises the shared counter when needed, so later auto-numbered points
            // continue past id. Loading id 50 makes the next auto id at least 51, and a counter
            // already past that is kept.
            idCounter = System.Math.Max(idCounter, id + 1);
        }

        #endregion Construction


        #region Specific SID/STAR Properties

        public int Id { get; set; }

        public string Altitude { get; set; }

        public string Altitude2 { get; set; }

        public string AltitudeType { get; set; }

        public string DescCode { get; set; }

        public bool ByAtcOnly { get; set; }

        /// <summary>
        /// If a leg type is one of the designated manual termination leg types, then return true.
        /// See: ManualTerminationLegTypes
        /// </summary>
        public bool IsManualTerminationType
        {
            get
            {
                // Tests membership in the per-instance list below, so a caller that edits that
                // list changes the answer for this point only.
                if (ManualTerminationLegTypes.Contains(LegType))
                {
                    return true;
                }
                return false;
            }
        }

        public ProcedureLegType LegType { get; set; }

        public List<ProcedureLegType> ManualTerminationLegTypes 
        { 
            get
            {
                if (_manualTerminationLegTypes == null)
                {
                    // Built lazily on first access and kept in the instance field, so each point
                    // creates the list once; a memberwise clone shares the same list object with
                    // its source.
                    _manualTerminationLegTypes = new List<ProcedureLegType>()
                    {
                        ProcedureLegType.ManualTermination,
                        ProcedureLegType.CourseToAltitude,
                        ProcedureLegType.VectorsToManualTermination,
                        ProcedureLegType.FixToManualTermination,
                        ProcedureLegType.HoldingToManualTermination,
                    };
                }
                return _manualTerminationLegTypes;
            }
        }

        public IPoint Point
        {
            get { return m_Point; }
            set
            {
                m_Point = value;
                // Fires with the name "Point" only; listeners are not told about Identifier,
                // Position or the other values that change along with it.
                OnPropertyChanged();
            }
        }

        public string Identifier
        {
            get
            {
                return Point?.Identifier ?? "";
            }
            set
            {
                // The write goes through to the wrapped point and is silently dropped when there
                // is none; no change event is raised.
                if (Point != null)
                {
                    Point.Identifier = value;
                }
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
                return Point?.UIR ?? "";
            }
        }

        public ISphericalCoordinate Position
        {
            get
            {
                return Point?.Position;
            }
        }

        public string ICAO
        {
            get
            {
                return Point?.ICAO ?? "";
            }
        }

        public int PointId
        {
            get
            {
                // -1 marks the absence of a wrapped point.
                return Point?.PointId ?? -1;
            }
        }

        //  ESIDSTARPoint.Name returns the name from the internal Point field.

        public string Name
        {
            get
            {
                return Point?.Name ?? "";
            }
            set
            {
                Point.Name = value;
            }
        }

        public void SetPosition(ISphericalCoordinate position)
        {
            Point.SetPosition(position);
        }

        public string LevelRestriction
        {
            get
            {
                // Concatenates type, first and second altitude with no separator, skipping null or
                // empty parts. For example, AltitudeType "+" with Altitude "5000" and no Altitude2
                // gives "+5000", and all three empty gives "".
                string levelRestr = string.IsNullOrEmpty(AltitudeType) ? string.Empty : AltitudeType;

                if (!string.IsNullOrEmpty(Altitude))
                {
                    levelRestr += Altitude;
                }

                if (!string.IsNullOrEmpty(Altitude2))
                {
                    levelRestr += Altitude2;
                }
                return levelRestr;
            }
        }

        public double MagneticVariation
        {
            get { return Point.MagneticVariation; }
        }

        public string MagneticVariationString
        {
            get { return Point.MagneticVariationString; }
        }

        public string Frequency
        {
            get
            {
                return Point?.Frequency ?? "";
            }
        }

        public bool IsFirstLegOfMissedApproach
        {
            get
            {
                // Reads the third character of DescCode; the length check keeps Substring from
                // throwing on short codes, so "EEM" gives true and "EE" gives false.
                if (string.IsNullOrEmpty(DescCode) || DescCode.Length < 3)
                {
                    return false;
                }
                return DescCode.Substring(2, 1) == "M" ? true : false;
            }
        }

        public bool IsMissedApproachPoint
        {
            get
            {
                // Same pattern on the fourth character: codes shorter than four characters give
                // false.
                if (string.IsNullOrEmpty(DescCode) || DescCode.Length < 4)
                {
                    return false;
                }
                return DescCode.Substring(3, 1) == "M" ? true : false;
            }
        }

        public bool IsRunwayAsWaypoint
        {
            get
            {
                if (string.IsNullOrEmpty(DescCode) || DescCode.Length < 1)
                {
                    return false;
                }
                // Only the first character matters: any code starting with "G" gives true.
                return DescCode.Substring(0, 1) == "G" ? true : false;
            }
        }

        public ESIDSTARPoint Clone()
        {
            // Shallow copy: the clone shares the wrapped point, the leg type list and the
            // PropertyChanged subscribers with the original, so Identifier or Name edits through
            // one show on the other. Id, LegType and the altitude strings can be reassigned
            // independently.
            return (ESIDSTARPoint)this.MemberwiseClone();
        }

        public IPoint ClonePoint()
        {
            return (IPoint)this.MemberwiseClone();
        }
        #endregion Specific SID/STAR Properties

        public event PropertyChangedEventHandler PropertyChanged;

        [NotifyPropertyChangedInvocator]
        protected virtual void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        #region State

        /// <summary>
        /// One counter for the whole class, shared by all instances; it only moves upward, through
        /// auto-numbering or through the id-taking constructor.
        /// </summary>
        private static int idCounter;

        private IPoint m_Point;
        private List<ProcedureLegType> _manualTerminationLegTypes = null;
        
        #endregion State
    }
}
