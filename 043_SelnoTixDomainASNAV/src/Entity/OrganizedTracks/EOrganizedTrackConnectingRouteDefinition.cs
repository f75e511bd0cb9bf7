namespace SelnoTix.Domain.ASNAV.Entity.OrganizedTracks
{
    /// <summary>
    /// Class describes a connecting route definition. This is the string part of the track message that describes
    /// the connecting routes
    /// </summary>
    public class EOrganizedTrackConnectingRouteDefinition : IEOrganizedTrackConnectingRouteDefinition
    {
        #region Constructors
        /// <summary>
        /// Default constructor
        /// </summary>
        public EOrganizedTrackConnectingRouteDefinition()
        {

        }

        #endregion Constructors

        #region Public Properties
        /// <summary>
        /// Definition
        /// </summary>
        public string Definition { get; set; }
        #endregion
    }
}
