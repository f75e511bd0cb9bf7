using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Domain.ASNAV.Entity
{
    /// <summary>
    /// Class defines a segment of the autoroute
    /// </summary>
    public class AutorouteSegment : IAutorouteSegment
    {
        #region Public Properties

        /// <summary>
        /// Flight level
        /// </summary>
        /// <remarks>This FL is calculated based on the minimum RAD FL or NAT Flightlevel and if
        /// the flightlevel is east or west </remarks>
        public int Flightlevel { get; set; }

        /// <summary>
        /// Start point
        /// </summary>
        public IPoint FromPoint { get; set; }
        /// <summary>
        /// End Point
        /// </summary>
        public IPoint ToPoint { get; set; }
        /// <summary>
        /// Connection name
        /// </summary>
        public string Connection { get; set; }

        /// <summary>
        /// Defines the connection type
        /// </summary>

        public RouteConnectionType ConnectionType { get; set; }

        /// <summary>
        /// Indicates if this road is an arrival part of the procedure
        /// </summary>
        public bool IsArrivalRoute { get; set; }

        /// <summary>
        /// Distance between From point and To point
        /// </summary>
        public ASLength Distance { get; set; }

        #endregion Public Properties

        /// <summary>
        /// Returns a deep clone of the Autoroute Point
        /// </summary>
        /// <returns>New instance of an AutorouteSegment</returns>
        public AutorouteSegment Clone()
        {
            return new AutorouteSegment()
            {
                Connection = Connection, 
                ConnectionType = ConnectionType, 
                Flightlevel = Flightlevel, 
                FromPoint = FromPoint, 
                IsArrivalRoute = IsArrivalRoute, 
                ToPoint = ToPoint, 
                Distance = Distance, 
            };
        }
    }
}
