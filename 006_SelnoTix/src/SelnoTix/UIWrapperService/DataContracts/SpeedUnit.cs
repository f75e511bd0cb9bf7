/*
 * Serializable speed unit choice; an unset field defaults to Knots, the zero value.
 */
using System.Runtime.Serialization;

namespace SelnoTix.UIWrapperService.DataContracts
{
    [DataContract(Name = "SpeedUnit")]
    public enum SpeedUnit
    {
        [EnumMember]
        Knots,
        [EnumMember]
        MetersSecond,
        [EnumMember]
        KilometersHour
    }
}
