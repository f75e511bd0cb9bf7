/*
 * Defines the kinds a parsed route element can take, and a small record that pairs an element's
 * identifier and source text with its kind.
 */
using System;

namespace SelnoTix.Utility.ATCRoute
{
    public enum ATCElementType
    {
        Empty,
        Point,
        Airway,
        DCT,
        Stay,
        SID,
        STAR,
        Rule,
        InitialFLSpeed,
        Unknown
    }

    internal class ATCElement
    {
        public string Ident { get; set; }
        public string Source { get; set; }
        public ATCElementType Type { get; set; }
    }
}
