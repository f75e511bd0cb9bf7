/*
 * Serializable pressure unit choice; an unset field defaults to Hectopascal, the zero value.
 */
using System.Runtime.Serialization;

namespace SelnoTix.UIWrapperService.DataContracts
{
    [DataContract(Name = "PressureUnit")]
    public enum PressureUnit
    {
        [EnumMember]
        Hectopascal,
        [EnumMember]
        InchOfMercury
    }
}
