/*
 * Models Mach as a speed unit over metres and seconds, with its ratio taken as the reciprocal of
 * 340.43 m/s.
 */
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Time;

namespace SelnoTix.Utility.ASUnits.Speed
{
    public class MachUnit : ASSpeedUnit
    {
        public MachUnit() : base(new Meter(), new Second())
        {
        }

        public override double BaseRatio
        {
            get
            {
                // Mach per metre per second: Mach 1 is 340.43 m/s.
                return 1 / 340.43;
            }
        }

        /// <summary>
        /// Declared without override, so it is only reached through a MachUnit reference.
        /// </summary>
        public string Abrevation
        {
            get
            {
                return "Mach";
            }
        }
    }
}
