/*
 * Stores a longitude interval that may cross longitude 180, kept as min ≤ max in unwrapped
 * degrees, so 170 to -170 becomes [170, 190]. Contains and Overlaps compare values directly and
 * again shifted by 360, so wrapped ranges still match.
 */
namespace SelnoTix.Utility.ASGeometry.Shapes.Curve_shapes.Sphere_Helper_Classes
{
    public class LonRange
    {
        public double min = 999999, max = -9999999;
        /// <summary>
        /// max is raised by 360 until it is at least min. Both then shift together by 360 until
        /// neither is above 540 or below -180, which keeps max - min unchanged.
        /// </summary>
        public LonRange(double p1, double p2)
        {
            this.min = p1;
            this.max = p2;

            while (this.max < this.min) this.max += 360;
            while (540 < this.min || 540 < this.max)
            {
                this.min -= 360;
                this.max -= 360;
            }
            while (-180 > this.min || -180 > this.max)
            {
                this.min += 360;
                this.max += 360;
            }
        }

        /// <summary>
        /// lon is raised to at least -180, tested, then tested again 360 higher, so [170, 190]
        /// contains -175. Values above the range are never lowered.
        /// </summary>
        public bool Contains(double lon)
        {
            while (-180 > lon) lon += 360;

            if ((this.min <= lon && lon <= this.max)) return true;
            else
            {
                lon += 360;
                if ((this.min <= lon && lon <= this.max)) return true;
                else return false;
            }
        }

        /// <summary>
        /// A span of 360 or more covers every longitude. Otherwise the closed intervals are
        /// compared as stored, then with one side shifted by 360; e.g. [170, 190] and [-180, -175]
        /// meet once -180 becomes 180.
        /// </summary>
        public bool Overlaps(LonRange other_range)
        {
            if (other_range == null) return false;

            if ((this.max - this.min) >= 360) return true;
            if ((other_range.max - other_range.min) >= 360) return true;

            if ((this.min <= other_range.min && other_range.min <= this.max) ||
                  (this.min <= other_range.max && other_range.max <= this.max) ||
                  (other_range.min <= this.min && this.min <= other_range.max) ||
                  (other_range.min <= this.max && this.max <= other_range.max))
            {
                return true;
            }

            if ((this.min <= other_range.min + 360 && other_range.min + 360 <= this.max) ||
                  (this.min <= other_range.max + 360 && other_range.max + 360 <= this.max) ||
                  (other_range.min <= this.min + 360 && this.min + 360 <= other_range.max) ||
                  (other_range.min <= this.max + 360 && this.max + 360 <= other_range.max))
            {
                return true;
            }

            return false;
        }
    }
}
