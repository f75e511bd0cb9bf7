/*
 * Weight value paired with its unit; a new instance reads zero Pound, the defaults.
 */
using System.Runtime.Serialization;

namespace SelnoTix.UIWrapperService.DataContracts
{
    [DataContract(Name = "Weight")]
    public class Weight
    {
        [DataMember]
        public double Value { get; set; }

        [DataMember]
        public WeightUnit Unit { get; set; }
    }
}
