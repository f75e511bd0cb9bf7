/*
 * Shared by the element handlers: AdjustResult sets a status and appends an optional error,
 * skipping a null result and returning the same instance.
 */
using SelnoTix.Utility.AtcRouteResolver.Contract;

namespace SelnoTix.Utility.AtcRouteResolver
{
    internal class AtcElementHandlerBase
    {
        protected ElementHandlingResult AdjustResult(ElementHandlingResult result, HandlingStatus status, AtcTokenError error)
        {
            if (result != null)
            {
                result.Status = status;
                if (error != null)
                {
                    result.Errors.Add(error);
                }
            }
            return result;
        }
    }
}
