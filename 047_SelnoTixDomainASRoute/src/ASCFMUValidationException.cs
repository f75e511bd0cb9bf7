/*
 * Exception for validation failures that passes only a message on to ASRouteException.
 */
namespace SelnoTix.Domain.ASRoute
{
    public class ASCFMUValidationException:ASRouteException
    {
        public ASCFMUValidationException(string msg)
            : base(msg)
        {}
    }
}
