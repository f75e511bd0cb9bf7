using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.Domain.ASNAV.Entity.OrganizedTracks
{
    /// <summary>
    /// Class describes one point on an organized track route
    /// </summary>
    public class EOrganizedTrackRoutePoint : IEOrganizedTrackRoutePoint
    {
        #region Constructors
        /// <summary>
        /// Default constructor
        /// </summary>
        public EOrganizedTrackRoutePoint()
        {

        }

        #endregion Constructors

        #region Public Properties
        /// <summary>
        /// Name of the point
        /// </summary>
        public string Name { get; set; }
        /// <summary>
        /// Position of the point
        /// </summary>
        public ISphericalCoordinate Position { get; set; }
        #endregion
    }
}
