using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.NavigationDatabase.Route
{
    /// <summary>
    /// A STAR and the approach flown after it; either may be null (an approach flown from the
    /// enroute point, or a STAR with no approach).
    /// </summary>
    public class StarApproachWrapper
    {
        public StarApproachWrapper(ISidStarWrapper star, ISidStarWrapper approach)
        {
            Star = star;
            Approach = approach;
        }

        public ISidStarWrapper Star { get; private set; }
        public ISidStarWrapper Approach { get; private set; }
    }
}
