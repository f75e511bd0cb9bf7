/*
 * Ties a section identifier and a numeric Id to one passenger load; instances are the items of the
 * compartment list's SectionLoads.
 */
using System.Runtime.Serialization;
using System.ServiceModel;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "PaxSectionLoad")]
    public class EDTOPaxSectionLoad
    {
        [DataMember]
        public string SectionIdentifier { get; set; }
        [DataMember]
        public int Id { get; set; }
        [DataMember]
        public EDTOPaxLoad PaxLoad { get; set; }
    }
}
