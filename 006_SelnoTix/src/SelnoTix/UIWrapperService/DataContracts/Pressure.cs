/*
 * A pressure reading paired with its unit, serialized as the data contract named Pressure.
 */
using System.Runtime.Serialization;

namespace SelnoTix.UIWrapperService.DataContracts
{
    [DataContract(Name = "Pressure")]
    public class Pressure
    {
        [DataMember]
        public double Value { get; set; }

        [DataMember]
        public PressureUnit Unit { get; set; }
    }
}
