using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASNAV.Entity.AirportProcedure.Arrival
{
    /// <summary>
    /// The longest way through a STAR: from the start point of its longest path to the runway.
    /// </summary>
    public class ELongestSTAR
    {
        public ELongestSTAR(ESIDSTAR star, IRunway runway, IPoint startPoint)
        {
            STAR = star;
            Runway = runway;
            StartPoint = startPoint;
        }

        public ESIDSTAR STAR { get; private set; }
        public IRunway Runway { get; private set; }
        public IPoint StartPoint { get; private set; }
    }
}
