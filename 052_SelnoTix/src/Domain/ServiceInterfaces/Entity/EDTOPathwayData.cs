/*
 * Carries a serializable list of data points as DestinationData; nothing here creates the list, so
 * it starts null.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.ServiceModel;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "EDTOPathwayData")]
    public class EDTOPathwayData
    {
        [DataMember]
        public List<EDTODataPoint> DestinationData { get; set; }
    }
}
