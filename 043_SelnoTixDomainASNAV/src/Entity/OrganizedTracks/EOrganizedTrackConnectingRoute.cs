namespace SelnoTix.Domain.ASNAV.Entity.OrganizedTracks
{
    /// <summary>
    /// Class describes a connecting route to or from an organized track
    /// </summary>
    public class EOrganizedTrackConnectingRoute
    {
        #region Constructors
        /// <summary>
        /// Default constructor
        /// </summary>
        public EOrganizedTrackConnectingRoute()
        {

        }

        #endregion Constructors
    }
}
