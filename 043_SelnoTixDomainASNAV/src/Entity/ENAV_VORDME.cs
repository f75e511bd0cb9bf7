using SelnoTix.Utility.ASAviationCodes.ICAO;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;

namespace SelnoTix.Domain.ASNAV.Entity
{
    /// <summary>
    /// VORDME
    /// </summary>
    public class ENAV_VORDME : ENAVBase
    {
        #region Constructor
        /// <summary>
        /// Default constructor
        /// </summary>
        /// <param name="navId">Identifier</param>
        /// <param name="point">Position</param>
        /// <param name="frequency">Frequency</param>
        /// <param name="variation">Variation</param>
        public ENAV_VORDME(ENAVIdentifier navId, ASPoint point, int frequency, double variation)
            : base(navId, point, frequency, variation)
        {
        }
        #endregion Constructor
    }   
}
