/*
 * Route point item for user-defined points; it adds nothing to the base class beyond being a
 * separate type.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.UIUtilities.Route
{
    public class UserDefinedRoutePointViewItem : RoutePointViewItem
    {
        #region Constructors

        public UserDefinedRoutePointViewItem(IERoutePoint routePoint) : base(routePoint)
        {
        }

        #endregion
    }
}
