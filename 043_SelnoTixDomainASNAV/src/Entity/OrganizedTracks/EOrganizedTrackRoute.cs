namespace SelnoTix.Domain.ASNAV.Entity.OrganizedTracks
{
    /// <summary>
    /// Class describes an organized track Route
    /// </summary>
    public class EOrganizedTrackRoute : IEOrganizedTrackRoute
    {
        #region Constructors
        /// <summary>
        /// Default constructor
        /// </summary>
        public EOrganizedTrackRoute()
        {

        }

        #endregion Constructors

        #region Public Properties
        /// <summary>
        /// Route definition
        /// </summary>
        public string Definition { get; set; }
        /// <summary>
        /// Points on the route
        /// </summary>
        public IEOrganizedTrackRoutePointCollection RoutePointCollection { get; set; }
        #endregion
    }
}
