// Client proxy of the token (sign-in) service: an access token for the suite's web APIs.
namespace SelnoTix.Foundation.ASWebServices.TokenServiceReference
{
    using System.Runtime.Serialization;
    using System.ServiceModel;
    using System.ServiceModel.Channels;
    using ASInterfaces.UserInterfaces;

    /// <summary>
    /// Implements IPPSTokenResponse, so TokenService can hand the deserialized reply straight to
    /// its callers.
    /// </summary>
    [DataContract(Namespace = "http://selnotix.aswebservices/token")]
    public class TokenResponse : IPPSTokenResponse
    {
        /// <summary>
        /// If this is empty or missing, TokenService treats the whole reply as no token.
        /// </summary>
        [DataMember] public string AccessToken { get; set; }
        /// <summary>
        /// No unit is fixed here; the value is passed through as received.
        /// </summary>
        [DataMember] public int ExpiresIn { get; set; }
    }

    [ServiceContract(Namespace = "http://selnotix.aswebservices/token")]
    public interface IToken
    {
        [OperationContract] TokenResponse GetToken(string userName, string password);
    }

    public class TokenClient : ClientBase<IToken>, IToken
    {
        public TokenClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        /// <summary>
        /// Forwards to Channel unchanged; the empty-token check happens in TokenService.
        /// </summary>
        public TokenResponse GetToken(string userName, string password) => Channel.GetToken(userName, password);
    }
}
