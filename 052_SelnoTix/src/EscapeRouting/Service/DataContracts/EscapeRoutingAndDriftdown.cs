/*
 * Holds the enums that the escape routing contracts exchange. Every member is an EnumMember, so
 * each one goes over the wire by name. CalcType, DepressMandatory and DriftDownMethod start with
 * NoValue at 0, which is what an unset field of those types holds.
 */
using System.Runtime.Serialization;

namespace SelnoTix.EscapeRouting.Service.DataContracts
{
    /// <summary>
    /// Sent as ParmType, so the name on the wire differs from the C# name.
    /// </summary>
    [DataContract(Name = "ParmType")]
    public enum CalcType
    {
        [EnumMember]
        NoValue,
        [EnumMember]
        EngineInop,
        [EnumMember]
        Depress,
        [EnumMember]
        Combined,
        [EnumMember]
        Split
    }

    [DataContract(Name = "WPType")]
    public enum WPType
    {
        [EnumMember]
        AS,
        [EnumMember]
        D,
        [EnumMember]
        DB,
        [EnumMember]
        E,
        [EnumMember]
        EA,
        [EnumMember]
        ER,
        [EnumMember]
        P,
        [EnumMember]
        PA,
        [EnumMember]
        PE,
        [EnumMember]
        UF
    }

    [DataContract(Name = "Applicability")]
    public enum Applicability
    {
        [EnumMember]
        Driftdown,
        [EnumMember]
        OxygenEscape,
        [EnumMember]
        Both
    }

    /// <summary>
    /// A three-state flag rather than a bool, so an unset value (NoValue) stays distinct from an
    /// explicit False.
    /// </summary>
    [DataContract(Name = "DepressMandatory")]
    public enum DepressMandatory
    {
        [EnumMember]
        NoValue,
        [EnumMember]
        True,
        [EnumMember]
        False
    }

    [DataContract(Name = "DriftDownMethod")]
    public enum DriftDownMethod
    {
        [EnumMember] NoValue,
        [EnumMember] One,
        [EnumMember] Two,
        [EnumMember] Both
    }


}
