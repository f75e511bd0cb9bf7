/*
 * Holds a start and end point pair.
 */
namespace SelnoTix.Utility.GeoTools
{
    internal class Segment
    {
        public Segment(IPoint start, IPoint end)
        {
            this.Start = start;
            this.End = end;
        }

        public IPoint Start { get; private set; }
        public IPoint End { get; private set; }

        /// <summary>
        /// Swaps in place and returns this same instance, so any holder of this segment sees it
        /// reversed.
        /// </summary>
        public Segment SwapStartEnd()
        {
            var temp = this.Start;
            this.Start = this.End;
            this.End = temp;
            return this;
        }
    }
}
