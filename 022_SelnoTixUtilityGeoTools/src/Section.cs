/*
 * Mutable ISection holding area info plus Distance and GCD values.
 */
namespace SelnoTix.Utility.GeoTools
{
    internal class Section : ISection
    {
        public IAreaInfo Info { get; set; }
        public double Distance { get; set; }
        public double GCD { get; set; }

        public Section(IAreaInfo info, double distance, double gcd)
        {
            // Stores a new AreaInfo built from info rather than the caller's instance.
            this.Info = new AreaInfo(info);
            this.Distance = distance;
            this.GCD = gcd;
        }
    }
}
