/*
 * A speed paired with its unit, serialized as the data contract named Speed.
 */
using System.Runtime.Serialization;

namespace SelnoTix.UIWrapperService.DataContracts
{
    [DataContract(Name = "Speed")]
    public class Speed
    {
        [DataMember]
        public double Value { get; set; }

        [DataMember]
        public SpeedUnit Unit { get; set; }
    }
}
