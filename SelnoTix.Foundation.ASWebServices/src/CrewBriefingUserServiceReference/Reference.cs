// Client proxy of the crew briefing user service: the crew briefing account of a user.
namespace SelnoTix.Foundation.ASWebServices.CrewBriefingUserServiceReference
{
    using System.Runtime.Serialization;
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    /// <summary>
    /// Members are matched by this namespace and by property name, so renaming a property or
    /// changing the namespace makes the client read that member as null or false, and it raises no
    /// error.
    /// </summary>
    [DataContract(Namespace = "http://selnotix.aswebservices/crewbriefinguser")]
    public class CBUser
    {
        [DataMember] public string UserName { get; set; }
        [DataMember] public string PPSName { get; set; }
        [DataMember] public string UserFirstName { get; set; }
        [DataMember] public string UserLastName { get; set; }
        [DataMember] public bool UserAdminRights { get; set; }
        [DataMember] public bool CompanySettingsAdminRights { get; set; }
    }

    [ServiceContract(Namespace = "http://selnotix.aswebservices/crewbriefinguser")]
    public interface ICrewBriefingUser
    {
        [OperationContract] CBUser GetCBUser(string userName, string password);
    }

    public class CrewBriefingUserClient : ClientBase<ICrewBriefingUser>, ICrewBriefingUser
    {
        public CrewBriefingUserClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        /// <summary>
        /// Makes a blocking request-reply call through Channel. A service fault or a transport
        /// failure is thrown here, and once the channel has faulted the client must be aborted and
        /// replaced, not reused.
        /// </summary>
        public CBUser GetCBUser(string userName, string password) => Channel.GetCBUser(userName, password);
    }
}
