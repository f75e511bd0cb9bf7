/*
 * Holds a named chart point whose X and Y are stored unrounded but read back rounded: X to two
 * decimals, Y to a whole number.
 */
using System;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public class ChartPoint
    {
        private double pX;
        private double pY;
        public ChartPoint(string labelName, double x, double y)
        {
            XValue = x;
            YValue = y;
            Name = labelName;
        }
        public double XValue
        {
            get { return Math.Round(this.pX, 2); }
            set { this.pX = value; }
        }
        public double YValue
        {
            // Math.Round uses banker's rounding by default, so a stored 2.5 reads back as 2 and
            // 3.5 as 4.
            get { return Math.Round(this.pY, 0); }
            set
            {
                this.pY = value;
            }
        }
        public string Name { get; set; }
    }
}
