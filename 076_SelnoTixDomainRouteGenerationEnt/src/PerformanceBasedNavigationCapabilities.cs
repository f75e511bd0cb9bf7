/*
 * Twenty-four separate PBN capability flags, covering RNAV 10, 1, 2 and 5, RNP 1 and 4, and RNP
 * approach types. The All flags (RNAV1All, RNAV2All, RNAV5All, RNP1All) are stored apart from the
 * per-sensor flags, and nothing here derives one from the others. For example, setting RNAV1All
 * leaves RNAV1GNSS, RNAV1DMEDME and RNAV1DMEDMEIRU false.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class PerformanceBasedNavigationCapabilities : EntityBase
    {
        public bool RNAV10 { get; set; }
        public bool RNAV1All { get; set; }
        public bool RNAV1DMEDME { get; set; }
        public bool RNAV1DMEDMEIRU { get; set; }
        public bool RNAV1GNSS { get; set; }
        public bool RNAV2All { get; set; }
        public bool RNAV2DMEDME { get; set; }
        public bool RNAV2DMEDMEIRU { get; set; }
        public bool RNAV2GNSS { get; set; }
        public bool RNAV5All { get; set; }
        public bool RNAV5DME { get; set; }
        public bool RNAV5GNSS { get; set; }
        public bool RNAV5INSOrIRS { get; set; }
        public bool RNAV5LoranC { get; set; }
        public bool RNAV5VORDME { get; set; }
        public bool RNP1All { get; set; }
        public bool RNP1DME { get; set; }
        public bool RNP1DMEIRU { get; set; }
        public bool RNP1GNSS { get; set; }
        public bool RNP4 { get; set; }
        public bool RNPARApproachWithRF { get; set; }
        public bool RNPARApproachWithoutRF { get; set; }
        public bool RNPApproach { get; set; }
        public bool RNPApproachBAROVNAV { get; set; }

    }
}
