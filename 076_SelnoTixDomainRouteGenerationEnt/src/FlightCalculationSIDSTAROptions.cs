/*
 * Sets how SID and STAR procedures enter the flight calculation. Flags can force them, compute
 * them fully, ignore the ones in the ATC string, or pick the longest or shortest. Fixed SID and
 * STAR lengths are given for the static-distance mode.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class FlightCalculationSIDSTAROptions : EntityBase
    {
        public bool ForceUseOfProceduresIfAvailable { get; set; }

        public bool FullSIDSTARCalculation { get; set; }

        public bool IgnoreExplicitSIDSTARsInATCString { get; set; }

        public Length SIDDistance { get; set; }

        public Length STARDistance { get; set; }

        /// <summary>
        /// These are separate bools, so longest and shortest may both be set at once.
        /// </summary>
        public bool UseLongestSIDSTAR { get; set; }

        public bool UseShortestSIDSTAR { get; set; }

        public bool UseStaticSIDSTARDistance { get; set; }
    }
}
