namespace SelnoTix.OverflightCost.PPS8Integration
{
    /// <summary>
    /// The part of a route inside one FIR: its flown distance and its great-circle distance, in
    /// nautical miles.
    /// </summary>
    public class OverflightCostSegment
    {
        public OverflightCostSegment(string fir, int distance, int gcd)
        {
            FIR = fir;
            Distance = distance;
            GCD = gcd;
        }

        public string FIR { get; private set; }

        public int Distance { get; private set; }

        public int GCD { get; private set; }
    }
}
