using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Time;

namespace SelnoTix.Utility.ASUnits.Speed
{
    public class MachUnit : ASSpeedUnit
    {
        /// <summary>
        /// Builds Mach on meters and seconds, which BaseRatio's conversion ratio relates to.
        /// </summary>
        public MachUnit() : base(new Meter(), new Second())
        {
        }

        public double BaseRatio
        {
            get
            {
                // Fixed value, so every MachUnit instance reports the same ratio.
                return 340.43;
            }
        }

        public string Abrevation
        {
            get
            {
                return "Mach";
            }
        }
    }
}
