/*
 * Carries ATC flight plan data: the flight rule, the flight type, the aircraft count, a special
 * handling reason, free key and text item fields, and optional supplementary info. Nullable
 * members let null mean "not given" rather than defaulting to the enum's first member.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class ATCData : EntityBase
    {
        public ATCFlightRule? FilghtRule { get; set; }

        public bool IncludeEETInField18 { get; set; }

        /// <summary>
        /// This flag is separate from SupplementaryInfo, so data may be present but left out, or
        /// the flag may be set while SupplementaryInfo is null.
        /// </summary>
        public bool IncludeSupplementaryInfo { get; set; }

        public int? NumberOfAircrafts { get; set; }

        public List<ATCOtherItemField> OtherItemFields { get; set; }

        public SpecialHandlingReason? ReasonForSpecialHandling { get; set; }

        public ATCSupplementaryInfo SupplementaryInfo { get; set; }

        public ATCFlightType? TypeOfFlight { get; set; }
    }

    /// <summary>
    /// One extra item field, stored as a key and its text.
    /// </summary>
    public class ATCOtherItemField : EntityBase
    {
        public string Key { get; set; }

        public string Text { get; set; }
    }

    /// <summary>
    /// PersonsOnBoard is nullable, so an unknown count stays distinct from zero.
    /// </summary>
    public class ATCSupplementaryInfo : EntityBase
    {
        public int? PersonsOnBoard { get; set; }

        public string PilotInCommand { get; set; }

        public string Remarks { get; set; }
    }
}
