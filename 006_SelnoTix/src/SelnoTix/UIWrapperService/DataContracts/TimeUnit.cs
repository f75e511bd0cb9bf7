/*
 * Serializable time unit choice; an unset field defaults to Seconds, the zero value.
 */
using System.Runtime.Serialization;

namespace SelnoTix.UIWrapperService.DataContracts
{
    [DataContract(Name = "TimeUnit")]
    public enum TimeUnit
    {
        [EnumMember]
        Seconds,
        [EnumMember]
        Minutes,
        [EnumMember]
        Hours
    }
}
