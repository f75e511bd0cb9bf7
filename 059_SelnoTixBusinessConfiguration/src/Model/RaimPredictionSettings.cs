/*
 * Holds RAIM prediction options: credentials, numeric settings and the chosen provider, plus one
 * derived flag.
 */
namespace SelnoTix.Business.Configuration.Model
{
    public enum RaimPredictionProvider
    {
        None,
        DWInternational,
        Volpe,
    }

    public class RaimPredictionSettings
    {
        public int TestMode { get; set; }
        /// <summary>
        /// Only a TestMode of exactly 1 counts as true; 0, 2 or -1 read as false.
        /// </summary>
        public bool TestModeBool => TestMode == 1;
        public string User { get; set; }
        public string Password { get; set; }
        public int MaskAngle { get; set; }
        public double RNPDep { get; set; }
        public double RNPDest { get; set; }
        public double RNPEnroute { get; set; }
        public double RNPAlt { get; set; }
        public int IntervalMinutes { get; set; }
        public int OffsetCount { get; set; }
        public int OffsetMinutes { get; set; }
        public string ReportTemplateName { get; set; }
        /// <summary>
        /// Defaults to None, the enum's 0 value, when never set.
        /// </summary>
        public RaimPredictionProvider PredictionProvider { get; set; }
    }
}
