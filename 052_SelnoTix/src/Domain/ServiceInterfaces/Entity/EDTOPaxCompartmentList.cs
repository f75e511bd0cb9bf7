/*
 * Groups per-section passenger loads with a passenger total that is stored separately and never
 * computed from the sections.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.ServiceModel;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "PaxCompartmentList")]
    public class EDTOPaxCompartmentList
    {
        [DataMember]
        public bool EnableAutoLuggage { get; set; }

        /// <summary>
        /// Starts with an empty list so callers can add sections without a null check;
        /// DataContractSerializer does not run this constructor when deserializing.
        /// </summary>
        public EDTOPaxCompartmentList()
        {
            SectionLoads = new List<EDTOPaxSectionLoad>();
        }

        [DataMember]
        public List<EDTOPaxSectionLoad> SectionLoads { get; set; }
        [DataMember]
        public int TotalNumberOfPax { get; set; }
    }
}
