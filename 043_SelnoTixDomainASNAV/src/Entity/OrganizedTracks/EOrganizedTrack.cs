using System.Collections.Generic;

namespace SelnoTix.Domain.ASNAV.Entity.OrganizedTracks
{
    /// <summary>
    /// Class describes an organized track message
    /// </summary>
    public class EOrganizedTrack : IEOrganizedTrack
    {

        #region Constructors
        /// <summary>
        /// Default constructor
        /// </summary>
        public EOrganizedTrack()
        {
        }


        #endregion Constructors


        #region Public Properties
        /// <summary>
        /// Identifies the track.
        /// </summary>
        public IEOrganizedTrackIdentifier Identifier { get; set; }

        /// <summary>
        /// Holds information about the level this track definition is valid at
        /// </summary>
        public string TrackDefinition { get; set; }

        /// <summary>
        /// Describes the route of a specific organized track
        /// </summary>
        public IEOrganizedTrackRoute Route { get; set; }

        /// <summary>
        /// Level Definitions
        /// </summary>
        public List<IEOrganizedTrackLevelDefinition> LevelDefinitions { get; set; }

        /// <summary>
        /// Connecting route definitions
        /// </summary>
        public List<IEOrganizedTrackConnectingRouteDefinition> ConnectingRouteDefinitions { get; set; }

        #endregion Public Properties
    }
}
