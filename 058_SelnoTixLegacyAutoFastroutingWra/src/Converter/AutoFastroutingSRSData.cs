using System;
using System.Collections.Generic;
using SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces;

namespace SelnoTix.Legacy.AutoFastroutingWrapper.Converter
{
    /// <seealso cref="SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces.IAutoFastroutingWrapperSRSData" />
    public class AutoFastroutingSRSData : IAutoFastroutingWrapperSRSData
    {
        /// <summary>
        /// Gets or sets the srs identifier.
        /// </summary>
        /// <value>
        /// The srs identifier.
        /// </value>
        public int SRSId { get; set; }

        /// <summary>
        /// Gets or sets the identifier.
        /// </summary>
        /// <value>
        /// The identifier.
        /// </value>
        public string Identifier { get; set; }

        /// <summary>
        /// Gets or sets the points.
        /// </summary>
        /// <value>
        /// The points.
        /// </value>
        public List<IAutoFastroutingWrapperSRSPoint> Points { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is track message.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is track message; otherwise, <c>false</c>.
        /// </value>
        public bool IsOTSTrack { get; set; }
    }
}
