/*
 * Carries an application key plus optional relay details, and SelnoTixSecurityContext.Internal
 * sends it as a message header. Both top-level members are required and are not emitted at their
 * default, so serializing with a null key or a null relay block fails. Internal always fills both.
 * The three nested relay fields are optional and are omitted when null.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Services.Security
{
    [DataContract(Namespace =NS.SECURITY)]
    public class SelnoTixApplicationCredentials
    {
        [DataMember(Name = "ApplicationKey", Order = 1, IsRequired = true, EmitDefaultValue = false)]
        public string ApplicationKey { get; set; }

        [DataMember(Name = "RelayInfo", Order = 2, IsRequired = true, EmitDefaultValue = false)]
        public ApplicationRelayInfo RelayInfo { get; set; }

        [DataContract(Namespace = NS.SECURITY)]
        public class ApplicationRelayInfo
        {
            [DataMember(Name = "PPSName", Order = 1, IsRequired = false, EmitDefaultValue = false)]
            public string PPSName { get; set; }

            [DataMember(Name = "Username", Order = 2, IsRequired = false, EmitDefaultValue = false)]
            public string Username { get; set; }

            [DataMember(Name = "PartnerUsername", Order = 3, IsRequired = false, EmitDefaultValue = false)]
            public string PartnerUsername { get; set; }
        }
    }
}
