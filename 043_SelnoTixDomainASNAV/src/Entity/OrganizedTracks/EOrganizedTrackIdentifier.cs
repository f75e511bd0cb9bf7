namespace SelnoTix.Domain.ASNAV.Entity.OrganizedTracks
{
    /// <summary>
    /// Defines a track identifier
    /// </summary>
    public class EOrganizedTrackIdentifier : IEOrganizedTrackIdentifier
    {
        #region Constructors
        /// <summary>
        /// Default constructor
        /// </summary>
        public EOrganizedTrackIdentifier()
        {

        }

        #endregion Constructors

        #region Public Properties
        /// <summary>
        /// Name of the track
        /// </summary>
        public string Name { get; set; }
        #endregion
    }
}
