using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System;

namespace SelnoTix.Domain.ASFlight
{
    /// <summary>
    /// Waypoint data 
    /// </summary>
    public class EFlightWayPointData : IEFlightWayPointData
    {
        #region Member variables

        /// <summary>
        /// Immutable after construction: every field is assigned once in the constructor and
        /// exposed only through getters.
        /// </summary>
        private string m_WayPointId;
        private string m_WayPointName;
        private int m_WayPointType;
        private double m_WayPointVariation;
        /// <summary>
        /// Meaningful only for NDB and VOR types; other waypoint types are expected to pass 0 here.
        /// </summary>
        private double m_WayPointFrequency;
        private double m_GridMORA;


        #endregion

        #region -- Constructors and Destructor --

        /// <summary>
        /// Called when initializing a new instance of the <see cref="EFlightWayPointData"/> class.
        /// </summary>
        /// <param name="waypointId">Waypoint id (ICAO or ARINC4445 id)</param>
        /// <param name="waypointName">Waypoint name</param>
        /// <param name="waypointType">Waypoint Type</param>
        /// <param name="waypointVariation">Magnetic variation</param>
        /// <param name="waypointFrequency">Frequency (applicable only for NDB and VOR, if other type fallows value will be 0</param>
        /// <param name="GridMORA">Closest MORA</param>
        public EFlightWayPointData(string waypointId, string waypointName, int waypointType, double waypointVariation, double waypointFrequency, double GridMORA)
        {
            // Strings are stored as passed; no trimming or null check is applied, so a null id or
            // name reaches callers unchanged.
            m_WayPointId = waypointId;
            m_WayPointName = waypointName;
            // The type code is kept as a raw int and is not validated against any set of known
            // types.
            m_WayPointType = waypointType;
            m_WayPointVariation = waypointVariation;
            m_WayPointFrequency = waypointFrequency;
            m_GridMORA = GridMORA;
        }

        #endregion

        #region -- IEFlightWayPointData implementation --

        /// <summary>
        /// Grid MORA around waypoint
        /// </summary>
        public double GridMORA { get { return m_GridMORA; } }

        /// <summary>
        /// Waypoint id (ICAO or ARINC4445 id)
        /// </summary>
        public string Id { get { return m_WayPointId; } }

        /// <summary>
        /// Waypoint name
        /// </summary>
        public string Name { get { return m_WayPointName; } }

        /// <summary>
        /// Waypoint Type
        /// </summary>
        public int Type { get { return m_WayPointType; } }

        /// <summary>
        /// Magnetic variation
        /// </summary>
        public double Variation { get { return m_WayPointVariation; } }

        /// <summary>
        /// Frequency (applicable only for NDB and VOR, if other type fallows value will be 0
        /// </summary>
        public double Frequency { get { return m_WayPointFrequency; } }

        #endregion

    }
}
