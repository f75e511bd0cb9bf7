using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>
    /// Time is kept as text and Length as ASLength; nothing keeps the two in step.
    /// </summary>
    public class ETOPSRangeCertfication
    {

        /// <summary>
        /// Returns the certified ETOPS-time (Single/multiple). Normally, should be one or the other
        /// </summary>
        public string Time
        {
            get; set;
        }

        /// <summary>
        /// Returns the certified ETOPS-time (Single/multiple) in length
        /// </summary>
        public ASLength Length
        {
            get; set;
        }
    }
}
