/*
 * Data contract for the supplementary part of an ATC flight plan: persons on board, pilot in
 * command and remarks, all held as strings.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "ATCFlightSupplementaryInfo")]
    public class EDTOATCFlightSupplementaryInfo
    {
        [DataMember]
        public string PersonsOnBoard { get; set; }

        [DataMember]
        public string PilotInComand { get; set; }

        [DataMember]
        public string Remarks { get; set; }
    }
}
