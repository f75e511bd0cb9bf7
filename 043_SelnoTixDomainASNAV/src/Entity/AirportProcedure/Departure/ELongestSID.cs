using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASNAV.Entity.AirportProcedure.Departure
{
    /// <summary>
    /// The longest way through a SID: from the runway to the end point of its longest path.
    /// </summary>
    public class ELongestSID
    {
        public ELongestSID(ESIDSTAR sid, IRunway runway, IPoint endPoint)
        {
            SID = sid;
            Runway = runway;
            EndPoint = endPoint;
        }

        public ESIDSTAR SID { get; private set; }
        public IRunway Runway { get; private set; }
        public IPoint EndPoint { get; private set; }
    }
}
