using System;
using SelnoTix.Domain.ASInterfaces.Entity_Interfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASGeometry.Primitives;

namespace SelnoTix.Domain.ASNAV.Entity
{
    /// <summary>
    /// Base of the navaid and fix entities (VOR, DME, NDB, ILS, ...): a point identified by its
    /// number in the data set.
    /// </summary>
    public abstract class ENAVBase : INAVBase
    {
        protected ENAVBase(ENAVIdentifier navId, ASPoint point, double frequency, double variation)
        {
            NAVId = navId;
            Point = point;
            Frequency = frequency;
            Variation = variation;
        }

        public ASPoint Point { get; set; }
        public INAVIdentifier NAVId { get; set; }
        public double Frequency { get; set; }
        public double Variation { get; set; }

        public int Number
        {
            get { return NAVId.Number; }
        }

        public bool IsTerminalPoint
        {
            get { return false; }
        }

        public int GetIdentifier()
        {
            return Number;
        }

        /// <summary>
        /// True when the search text is the point's code or name, ignoring case.
        /// </summary>
        public bool EqualsSearchString(string search)
        {
            return string.Equals(NAVId.NAVId.Code, search, StringComparison.OrdinalIgnoreCase)
                || string.Equals(NAVId.NAVName, search, StringComparison.OrdinalIgnoreCase);
        }

        public bool Equals(INAVBase other)
        {
            return other != null && other.NAVId.Number == Number;
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as INAVBase);
        }

        public override int GetHashCode()
        {
            return Number;
        }
    }
}
