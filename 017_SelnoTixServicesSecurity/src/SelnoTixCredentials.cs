/*
 * Carries a username and password credential, with its kind, which
 * SelnoTixSecurityContext.CreateExternal sends as a message header. Type, Username and Password
 * are required, and Account is optional and omitted when null.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Services.Security
{
    [DataContract(Namespace = NS.SECURITY)]
    public class SelnoTixCredentials
    {
        /// <summary>
        /// At 0, which is no defined member, this required value is not emitted and serialization
        /// fails.
        /// </summary>
        [DataMember(Order = 1, IsRequired = true, EmitDefaultValue = false)]
        public CredentialType Type { get; set;  }

        [DataMember(Name = "Username", Order = 2, IsRequired = true, EmitDefaultValue = false)]
        public string Username { get; set; }

        [DataMember(Name = "Password", Order = 3, IsRequired = true, EmitDefaultValue = false)]
        public string Password { get; set; }

        [DataMember(Name = "Account", Order = 4, IsRequired = false, EmitDefaultValue = false)]
        public string Account { get; set; }
    }
}
