using SelnoTix.Utility.ASAviationCodes.ICAO;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;

namespace SelnoTix.Domain.ASNAV.Entity
{
    /// <summary>
    /// AwyFix
    /// </summary>
    public class ENAV_AwyFix : ENAVBase
    {
        #region Constructor
        /// <summary>
        /// Default constructor
        /// </summary>
        /// <param name="navId">NavIdentifier</param>
        /// <param name="point">ASPoint</param>
        /// <param name="variation">Variation</param>
        public ENAV_AwyFix(ENAVIdentifier navId, ASPoint point, double variation)
            : base(navId, point, 0, variation)
        {

        }
        #endregion Constructor
    }

}
