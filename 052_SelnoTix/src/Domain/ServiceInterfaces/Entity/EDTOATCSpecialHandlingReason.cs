/*
 * Lists the ATC special handling reasons sent under the contract name ATCSpecialHandlingReason,
 * each an EnumMember numbered in declaration order.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "ATCSpecialHandlingReason")]
    public enum EDTOATCSpecialHandlingReason
    {
        /// <summary>
        /// None is 0, so it is what a new or unset field of this type holds.
        /// </summary>
        [EnumMember]
        None, 
        [EnumMember]
        ALTRV, 
        [EnumMember]
        ATFMX, 
        [EnumMember]
        FFR,
        [EnumMember]
        FLTCK, 
        [EnumMember]
        HAZMAT, 
        [EnumMember]
        HEAD, 
        [EnumMember]
        HOSP, 
        [EnumMember]
        HUM, 
        [EnumMember]
        MARSA, 
        [EnumMember]
        MEDEVAC,
        [EnumMember]
        NONRVSM, 
        [EnumMember]
        SAR, 
        [EnumMember]
        STATE
    }
}
