using System;
using System.Text.RegularExpressions;

namespace SelnoTix.Utility.ASAviationCodes.ICAO
{
    /// <summary>
    /// An ICAO code kept as written. Two codes are equal when they are of the same kind and their
    /// texts match, ignoring case. The constructors do not check the text; each kind offers a
    /// static Verify method for that.
    /// </summary>
    public abstract class ICAOCode : IEquatable<ICAOCode>
    {
        protected ICAOCode(string code)
        {
            Code = code;
        }

        public string Code { get; }

        protected static bool Matches(string code, string pattern)
            => code != null && Regex.IsMatch(code, pattern);

        public bool Equals(ICAOCode other)
            => other != null && other.GetType() == GetType() && string.Equals(Code, other.Code, StringComparison.OrdinalIgnoreCase);

        public override bool Equals(object obj)
            => Equals(obj as ICAOCode);

        public override int GetHashCode()
            => Code == null ? 0 : Code.ToUpperInvariant().GetHashCode();

        public override string ToString()
            => Code;
    }

    /// <summary>ICAO location indicator of an airport: four letters, e.g. EHAM.</summary>
    public class ICAOAirport : ICAOCode
    {
        public ICAOAirport(string code) : base(code) { }

        public static bool VerifyICAOAirportCode(string code)
            => Matches(code, "^[A-Z]{4}$");
    }

    /// <summary>ICAO indicator of a flight information region: four letters, e.g. EHAA.</summary>
    public class ICAOFir : ICAOCode
    {
        public ICAOFir(string code) : base(code) { }

        /// <summary>The country part of the FIR: its first two letters (EHAA gives EH).</summary>
        public string FIRDenominator => Code != null && Code.Length > 2 ? Code.Substring(0, 2) : Code;

        public static bool VerifyICAOFirCode(string code)
            => Matches(code, "^[A-Z]{4}$");
    }

    /// <summary>AFTN address: a four-letter location, a three-letter office and a department letter, e.g. EHAMZQZX.</summary>
    public class ICAOAFTNAddress : ICAOCode
    {
        public ICAOAFTNAddress(string code) : base(code) { }

        public static bool VerifyICAOAFTNAddress(string code)
            => Matches(code, "^[A-Z]{8}$");
    }

    /// <summary>Identifier of a navigation point (waypoint, navaid or a written-out coordinate).</summary>
    public class ICAONAVId : ICAOCode
    {
        public ICAONAVId(string code) : base(code) { }
    }
}
