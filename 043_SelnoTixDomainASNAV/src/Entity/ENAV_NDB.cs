using SelnoTix.Utility.ASAviationCodes.ICAO;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;

namespace SelnoTix.Domain.ASNAV.Entity
{
    /// <summary>
    /// NDB
    /// </summary>
    public class ENAV_NDB : ENAVBase
    {
        #region Constructor
        /// <summary>
        /// Default constructor
        /// </summary>
        /// <param name="navId">Identifier</param>
        /// <param name="point">Position</param>
        /// <param name="frequency">Frequency</param>
        /// <param name="variation">Variation</param>
        public ENAV_NDB(ENAVIdentifier navId, ASPoint point, double frequency, double variation)
            : base(navId, point, frequency, variation)
        {
        }
        #endregion Constructor
    }
}
