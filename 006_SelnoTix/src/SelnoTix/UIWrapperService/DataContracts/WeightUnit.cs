/*
 * Serializable weight unit choice; an unset field defaults to Pound, the zero value.
 */
using System.Runtime.Serialization;

namespace SelnoTix.UIWrapperService.DataContracts
{
    [DataContract(Name = "WeightUnit")]
    public enum WeightUnit
    {
        [EnumMember]
        Pound,
        [EnumMember]
        Kilogram,
        [EnumMember]
        Tonnes
    }
}
