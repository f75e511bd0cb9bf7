/*
 * Exposes a read-only access token string from a token response.
 */
namespace ASInterfaces.UserInterfaces
{
    public interface IPPSTokenResponse
    {
        string AccessToken { get; }
    }
}
