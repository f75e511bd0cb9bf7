using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.AtcRouteResolver.Contract;

namespace SelnoTix.UIUtilities.ASNAVSelector
{
    /// <summary>
    /// One NAV point of the NAV point picker, as the NAV look-up found it.
    /// </summary>
    public class NAVDisplayItem
    {
        public NAVDisplayItem(RoutePoint navPoint)
        {
            Identifier = navPoint.Identifier;
            Name = navPoint.Name;
            Coordinate = new ASSphereCoord2D(navPoint.Latitude, navPoint.Longitude);
        }

        public string Identifier { get; }

        public string Name { get; }

        public ICoordinate Coordinate { get; }

        public override string ToString()
        {
            return string.IsNullOrEmpty(Name) ? Identifier : Identifier + " " + Name;
        }
    }
}
