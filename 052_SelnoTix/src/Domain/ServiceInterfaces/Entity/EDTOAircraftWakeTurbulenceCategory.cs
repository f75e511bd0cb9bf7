/*
 * Wake turbulence categories sent as AircraftWakeTurbulenceCategory; SuperHeavy shares Super's
 * value 3 but has no EnumMember of its own.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "AircraftWakeTurbulenceCategory")]
    public enum EDTOAircraftWakeTurbulenceCategory
    {
        [EnumMember]
        Light, 
        [EnumMember]
        Medium, 
        [EnumMember]
        Heavy, 
        [EnumMember]
        Super,
        SuperHeavy = Super,
    }
}
