/*
 * Data contract grouping a flight's ATC plan data: flight rules, number of aircraft, flight type,
 * supplementary info, special-handling reason and other-information entries.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "FlightATCData")]
    public class EDTOFlightATCData
    {
        [DataMember]
        public EDTOATCFlightRules FlightRules { get; set; }

        [DataMember]
        public int NumberOfAircrafts { get; set; }

        [DataMember]
        public EDTOATCFlightType ATCFlightType { get; set; }

        [DataMember]
        public EDTOATCFlightSupplementaryInfo ATCSupplementaryInfo { get; set; }

        [DataMember]
        public EDTOATCSpecialHandlingReason ATCSpecialHandlingReason { get; set; }

        /// <summary>
        /// Can be built from a space-separated code string through the EDTOATCOtherItemFieldList
        /// constructor that takes one.
        /// </summary>
        [DataMember]
        public EDTOATCOtherItemFieldList ATCOtherItemFieldList { get; set; }
    }
}
