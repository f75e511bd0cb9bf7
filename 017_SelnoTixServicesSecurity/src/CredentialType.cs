/*
 * Two credential kinds, serialized by member name in the security namespace.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Services.Security
{
    [DataContract(Namespace = NS.SECURITY)]
    public enum CredentialType
    {
        [EnumMember]
        User = 1,

        [EnumMember]
        Partner = 2
    }
}
