/*
 * Data contract pairing an aircraft's maximum take-off and landing weights, each given as an
 * EDTOWeight.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "EDTOAircraftWeights")]
    public class EDTOAircraftWeights
    {
        [DataMember]
        public EDTOWeight MaxTakeOffWeight { get; set; }

        [DataMember]
        public EDTOWeight MaxLandingWeight { get; set; }
    }
}
