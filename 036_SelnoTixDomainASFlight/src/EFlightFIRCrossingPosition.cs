using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASAviationCodes.ICAO;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.Domain.ASFlight
{
    /// <summary>
    /// FIR crossing position specification
    /// </summary>
    public class EFlightFIRCrossingPosition : EFlightPosition
    {
        #region -- Member variables --


        /// <summary>
        /// Set only by the constructor and read nowhere in this class; the base FIR code is the
        /// crossing fix, while these two name the FIRs on either side of it.
        /// </summary>
        private ICAOFir m_FromFirICAOCode;
        private ICAOFir m_ToFirICAOCode;

        #endregion

        #region -- Constructors and Destructor --

        /// <summary>
        /// Called when initializing a new instance of the <see cref="EFlightFIRCrossingPosition"/> class.
        /// </summary>
        /// <param name="firICAOCode">FIR fix</param>
        /// <param name="fromFIR">From FIR</param>
        /// <param name="toFIR">To FIR</param>
        /// <param name="wayPoint">Waypoint data</param>
        /// <param name="airwayLink">Reference to airway data that was used to get to the fix</param>
        /// <param name="calculatedCourse">Ground track calculated during cost calculation for this fix</param>
        /// <param name="position">Position</param>
        public EFlightFIRCrossingPosition(ICAOFir firICAOCode, ICAOFir fromFIR, ICAOFir toFIR, EFlightWayPointData wayPoint, EFlightAirwayData airwayLink, double calculatedCourse, ASSphereCoord3D<double, int> position)
            : base(firICAOCode, wayPoint, airwayLink, calculatedCourse, position)
        {
            // The crossing fix FIR goes to the base class; the from and to FIRs are kept here and
            // are not checked against it or each other.
            m_FromFirICAOCode = fromFIR;
            m_ToFirICAOCode = toFIR;
        }

        #endregion
    }

}
