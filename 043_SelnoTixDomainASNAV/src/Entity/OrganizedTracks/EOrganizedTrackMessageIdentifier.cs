using System;
using SelnoTix.Domain.ASInterfaces.Entity_Interfaces;

namespace SelnoTix.Domain.ASNAV.Entity.OrganizedTracks
{
    /// <summary>
    /// Message file identifier
    /// </summary>
    public class EOrganizedTrackMessageIdentifier : IEOrganizedTrackMessageIdentifier
    {
        #region Constructors
        /// <summary>
        /// Default constructor
        /// </summary>
        public EOrganizedTrackMessageIdentifier()
        {
            // Name starts as an empty string instead of null; ValidFrom, ValidTo and Number keep
            // their default values.
            Name = "";
        }

        #endregion Constructors


        #region Public Properties
        /// <summary>
        /// ValidFrom
        /// </summary>
        public DateTime ValidFrom { get; set; }
        /// <summary>
        /// ValidTo
        /// </summary>
        public DateTime ValidTo { get; set; }
        /// <summary>
        /// Name
        /// </summary>
        public string Name { get; set; }
        /// <summary>
        /// Pdf number
        /// </summary>
        public int Number { get; set; }
        #endregion Public Properties
    }
}
