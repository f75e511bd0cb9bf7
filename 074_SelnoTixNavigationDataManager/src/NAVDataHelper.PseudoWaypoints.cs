namespace SelnoTix.Domain.ASNAV
{
    public partial class NAVDataHelper
    {
        /// <summary>
        /// The route with its pseudo waypoints (named after their positions, e.g. NAT track points) written as positions.
        /// </summary>
        public string ReplacePseudoWaypoints(string atcRoute)
        {
            return new PseudoWaypointHelper(GetAllPseudoNamedWaypoints()).ReplacePseudoWaypoints(atcRoute);
        }
    }
}
