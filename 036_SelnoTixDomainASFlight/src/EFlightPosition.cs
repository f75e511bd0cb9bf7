using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASAviationCodes.ICAO;
using SelnoTix.Utility.ASGeometry.Coordinates;


namespace SelnoTix.Domain.ASFlight
{
    /// <summary>
    /// FIR cossing position as calculated by the cost calculator
    /// </summary>
    public class EFlightPosition : IEFlightPosition
    {
        #region Member variables

        /// <summary>
        /// All fields are set once in the constructor and exposed read-only, so a position never
        /// changes after it is built.
        /// </summary>
        private ICAOFir m_FirICAOCode;
        private EFlightWayPointData m_WayPoint;
        private EFlightAirwayData m_AirwayLink;
        private double m_CalculatedCourse;
        private ASSphereCoord3D<double, int> m_Position;

        #endregion

        #region -- Constructors and Destructor --

        /// <summary>
        /// Called when initializing a new instance of the <see cref="EFlightPosition"/> class.
        /// </summary>
        /// <param name="firICAOCode">FIR fix</param>
        /// <param name="wayPoint">Waypoint data reference</param>
        /// <param name="airwayLink">Reference to airway data that was used to get to the fix</param>
        /// <param name="calculatedCourse">Ground track calculated during cost calculation for this fix</param>
        /// <param name="position">Position WGS84 3D point 
        /// X (Longitude) as double -180.00000000 - +180.00000000 
        /// Y (Latitude) as double -90.00000000 - +90.00000000 
        /// Z (Elevation/Altitude) as int</param>
        public EFlightPosition(ICAOFir firICAOCode, EFlightWayPointData wayPoint, EFlightAirwayData airwayLink, double calculatedCourse, ASSphereCoord3D<double, int> position)
        {
            // References are stored as given with no null checks, so a null waypoint, airway or
            // position surfaces only when a caller reads it.
            m_FirICAOCode = firICAOCode;
            m_WayPoint = wayPoint;
            m_AirwayLink = airwayLink;
            // Ground track from the cost calculation, stored as passed with no range
            // normalisation, so whatever convention the calculator used is kept.
            m_CalculatedCourse = calculatedCourse;
            // Expected as WGS84 with longitude -180..+180 and latitude -90..+90 and an integer
            // altitude, but nothing here enforces those ranges.
            m_Position = position;
        }

        #endregion

        #region IEFlightPosition 

        /// <summary>
        /// FIR fix
        /// </summary>
        public ICAOFir FirICAOCode { get { return m_FirICAOCode; } }
        /// <summary>
        /// Waypoint data reference
        /// </summary>
        public IEFlightWayPointData WayPoint { get { return m_WayPoint; } }
        /// <summary>
        /// Reference to airway data that was used to get to the fix
        /// </summary>
        public IEFlightAirwayData Airway { get { return m_AirwayLink; } }
        /// <summary>
        /// Ground track calculated during cost calculation for this fix.
        /// </summary>
        public double CalculatedCourse { get { return m_CalculatedCourse; } }
        /// <summary>
        /// Position WGS84 3D point 
        /// X (Longitude) as double -180.00000000 - +180.00000000 
        /// Y (Latitude) as double -90.00000000 - +90.00000000 
        /// Z (Elevation/Altitude) as int
        /// </summary>
        public ASSphereCoord3D<double, int> Position { get { return m_Position; } }

        #endregion


    }
}
