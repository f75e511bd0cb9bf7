/*
 * Route message severities, from NONE (0) up to ERROR (3).
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public enum RouteMessageType
    {
        NONE,
        INFORMATION,
        WARNING,
        ERROR
    }
}
