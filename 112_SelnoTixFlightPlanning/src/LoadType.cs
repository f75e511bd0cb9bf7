/*
 * An abstract load description with a passenger count, a numeric load and a format text, plus a
 * passenger-only subtype that formats its count and rejects the numeric load.
 */
namespace SelnoTix.FlightPlanning
{
    using System;

    public abstract class LoadType
    {
        public const string LoadSeparator = ";";
        public abstract int PaxValue { get; set; }
        public abstract double LoadValue { get; set; }
        public abstract string LoadTypeText { get; }
        public abstract override string ToString();
    }

    public class PaxLoadType : LoadType
    {
        public override int PaxValue { get; set; }
        public override double LoadValue
        {
            // A passenger load has no numeric value, so both reading and writing LoadValue throw
            // and callers must use PaxValue.
            get { throw new NotSupportedException(); }
            set { throw new NotSupportedException(); }
        }
        public override string LoadTypeText
        {
            // The {0} placeholder is filled by ToString, so a PaxValue of 120 prints this prefix
            // followed by ": 120".
            get { return LoadTypes.Pax.ToString() + ": {0}"; }
        }

        public override string ToString()
        {
            return string.Format(LoadTypeText, PaxValue);
        }
    }
}
