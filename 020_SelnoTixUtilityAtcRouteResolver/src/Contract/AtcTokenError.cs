/*
 * Holds one route token that could not be resolved, with its error message; only this assembly can
 * construct one.
 */
namespace SelnoTix.Utility.AtcRouteResolver.Contract
{
    public class AtcTokenError
    {
        internal AtcTokenError(string token, string message)
        {
            Token = token;
            Message = message;
        }

        public string Token { get; }
        public string Message { get; }
    }
}
