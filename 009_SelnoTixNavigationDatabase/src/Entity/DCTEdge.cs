using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.NavigationDatabase.Entity
{
    /// <summary>
    /// A direct (DCT) segment allowed between two points within a flight-level band, of one DCT
    /// segment type; the airports are set when the segment belongs to a departure or destination.
    /// </summary>
    public class DCTEdge
    {
        public DCTEdge(IPoint from, IPoint to, int lowerFl, int upperFl, DCTSegmentType dctType, EAirport fromAirport, EAirport toAirport)
        {
            From = from;
            To = to;
            LowerFl = lowerFl;
            DCTType = dctType;
            FromAirport = fromAirport;
            ToAirport = toAirport;
        }

        public IPoint From { get; private set; }
        public IPoint To { get; private set; }
        public int LowerFl { get; private set; }
        public DCTSegmentType DCTType { get; private set; }
        public EAirport FromAirport { get; private set; }
        public EAirport ToAirport { get; private set; }
    }
}
