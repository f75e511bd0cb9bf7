using System.Collections.Generic;

namespace SelnoTix.Domain.ASNAV.Entity.OrganizedTracks
{
    /// <summary>
    /// Class describes a level. Base class for westbound and eastbound track levels
    /// </summary>
    public abstract class EOrganizedTrackLevelDefinition : IEOrganizedTrackLevelDefinition
    {
        #region Constructors
        /// <summary>
        /// Default constructor
        /// </summary>
        protected EOrganizedTrackLevelDefinition()
        {

        }

        #endregion Constructors

        #region Public Properties
        /// <summary>
        /// Gets or sets the Name
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the Definition string
        /// </summary>
        public string Definition { get; set; }

        /// <summary>
        /// Gets the flightlevels – 11, 13, 15 or 17 are odd levels only, 27, 29, 31, 33 or 35 are even levels only,
        /// 37, 39, 41 or 43 are both odd and even levels
        /// </summary>
        public List<int> Levels { get; set; }

        #endregion Public Properties
    }
}
