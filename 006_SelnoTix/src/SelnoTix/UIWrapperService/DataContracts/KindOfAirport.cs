/*
 * Data contract enum for an airport kind, with six serializable member names.
 */
using System.Runtime.Serialization;

namespace SelnoTix.UIWrapperService.DataContracts
{
    [DataContract(Name = "KindOfAirport")]
    public enum KindOfAirport
    {
        /// <summary>
        /// Dep is the zero value, so an unset field of this type reads as Dep.
        /// </summary>
        [EnumMember]
        Dep,
        [EnumMember]
        Dest,
        [EnumMember]
        Alt1,
        [EnumMember]
        Alt2,
        [EnumMember]
        Dalt,
        [EnumMember]
        NotAValue
    }
}
