/*
 * Describes an aircraft's radio and navigation fit as a set of separate flags, plus nested ACARS,
 * CPDLC and RTF equipment objects that stay null until assigned.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class RadioAndNavigationEquipment : EntityBase
    {
        public ATCACARSEquipment ACARSEquipment { get; set; }
        public bool ADF { get; set; }
        public CPDLCEquipment CPDLCEquipment { get; set; }
        public bool DME { get; set; }
        public bool GBASLandingSystem { get; set; }
        public bool GNSS { get; set; }
        public bool HFRTF { get; set; }
        public bool ILS { get; set; }
        public bool INS { get; set; }
        public bool LORAN { get; set; }
        public bool LPV { get; set; }
        public bool MLS { get; set; }
        public bool MNPS { get; set; }


        /// <summary>
        /// NoEquipment and StandardEquipment sit beside the single flags. Setting either one
        /// changes no other flag here, so code that reads them must decide which takes precedence.
        /// </summary>
        public bool NoEquipment { get; set; }

        public bool Other { get; set; }
        /// <summary>
        /// PBN is a separate flag from the detailed PerformanceBasedNavigationCapabilities on
        /// AircraftEquipment; the two are not linked here.
        /// </summary>
        public bool PBN { get; set; }
        public RTFEquipment RTFEquipment { get; set; }

        public bool RVSM { get; set; }
        public bool StandardEquipment { get; set; }

        public bool TACAN { get; set; }
        public bool UHF { get; set; }
        public bool VHF { get; set; }
        public bool VHF833Spacing { get; set; }
        public bool VOR { get; set; }
    }
}
