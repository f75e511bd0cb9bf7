/*
 * Holds serializable per-category passenger counts, a standard-load flag and a computed total.
 */
using System.Runtime.Serialization;
using System.ServiceModel;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "PaxLoad")]
    public class EDTOPaxLoad
    {
        [DataMember]
        public int NumberOfFemales { get; set; }
        [DataMember]
        public int NumberOfMales { get; set; }
        [DataMember]
        public int NumberOfChildren { get; set; }
        [DataMember]
        public int NumberOfInfants { get; set; }
        [DataMember]
        public bool IsStandardPaxLoad { get; set; }
        /// <summary>
        /// Has no DataMember attribute, so it is not serialized and is recomputed on each read; 2
        /// females, 3 males, 1 child and 1 infant give 7.
        /// </summary>
        public int TotalPaxLoad { get { return NumberOfMales + NumberOfFemales + NumberOfChildren + NumberOfInfants; } }
    }
}
