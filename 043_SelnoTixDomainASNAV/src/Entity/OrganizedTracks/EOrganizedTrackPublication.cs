using SelnoTix.Domain.ASInterfaces.Entity_Interfaces;

namespace SelnoTix.Domain.ASNAV.Entity.OrganizedTracks
{
    /// <summary>
    /// Descripes an organized track message publication
    /// </summary>
    public abstract class EOrganizedTrackPublication
    {
        #region Constructors
        /// <summary>
        /// Default constructor
        /// </summary>
        public EOrganizedTrackPublication()
        {
            // Both properties start with empty objects, so a new publication never has null tracks
            // or a null identifier unless they are set to null later.
            Tracks = new EOrganizedTrackCollection();
            OrganizedTrackMessageIdentifier = new EOrganizedTrackMessageIdentifier();
        }

        #endregion Constructors

        #region Public Methods

        /// <summary>
        /// Get the number/identifier for this file
        /// </summary>
        /// <returns></returns>
        public int GetIdentifier()
        {
            // This returns the identifier's Number, which is 0 unless it has been set.
            return OrganizedTrackMessageIdentifier.Number;
        }

        #endregion Public Methods

        #region Public Properties
        /// <summary>
        /// Minimum flightlevel
        /// </summary>
        public int MinimumFlightlevel { get; set; }
        /// <summary>
        /// Maximum flightlevel
        /// </summary>
        public int MaximumFlightlevel { get; set; }


        /// <summary>
        /// Organized Tracks Message File Publications
        /// </summary>
        public IEOrganizedTrackCollection Tracks { get; set; }

        /// <summary>
        /// Identification of the organized track message
        /// </summary>
        public IEOrganizedTrackMessageIdentifier OrganizedTrackMessageIdentifier { get; set; }
        #endregion Public Properties

    }
}
