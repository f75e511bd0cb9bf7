/*
 * Converts between a string of two-character navigation codes and one boolean flag per code. The
 * string constructor checks only that the length is even, cuts the string into pairs with Split,
 * and sets the flag matched by each pair, throwing on any pair it does not know. ToString walks
 * the flags in a fixed order and appends the pair of each set flag. Parsing and printing therefore
 * keep the set of codes but not their order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using System.ServiceModel;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "PerformanceBasedNavigationCapabilities")]
    public class EDTOPerformanceBasedNavigationCapabilities
    {

        /// <summary>
        /// Cuts str into consecutive chunkSize-long pieces and drops any trailing remainder:
        /// "A1B2C" with size 2 gives "A1" and "B2". The sequence is lazy, so Substring runs only as
        /// the caller enumerates.
        /// </summary>
        static IEnumerable<string> Split(string str, int chunkSize)
        {
            return Enumerable.Range(0, str.Length / chunkSize)
                .Select(i => str.Substring(i * chunkSize, chunkSize));
        }

        /// <summary>
        /// Leaves every capability false so callers can set flags one at a time.
        /// </summary>
        public EDTOPerformanceBasedNavigationCapabilities()
        {
        }

        /// <summary>
        /// divide the PBN string to corresponding membder of this class
        /// </summary>
        /// <param name="str">PBN string</param>
        public EDTOPerformanceBasedNavigationCapabilities(string str)
        {
            // Rejecting odd lengths means Split never drops a trailing character. A null str
            // throws NullReferenceException inside the check, and an empty string passes and sets
            // no flag.
            if (!ValidatePerformanceString(str))
                throw new ArgumentException("String not in valid format");

            // For "D1O1S1" this yields "D1", "O1" and "S1", which turn on RNAV1All, RNP1All and
            // RNPApproach.
            IEnumerable<string> parts = Split(str, 2);


            // A repeated pair just sets its flag again, so "A1A1" parses the same as "A1".
            foreach (var pbnCode in parts)
            {
                // Matching is exact and case-sensitive, so "a1" goes to the default branch.
                switch (pbnCode)
                {
                    case "A1":
                        RNAV10 = true;
                        break;
                    case "B1":
                        RNAV5All = true;
                        break;
                    case "B2":
                        RNAV5GNSS = true;
                        break;
                    case "B3":
                        RNAV5DME = true;
                        break;
                    case "B4":
                        RNAV5VORDME = true;
                        break;
                    case "B5":
                        RNAV5INSOrIRS = true;
                        break;
                    case "B6":
                        RNAV5LoranC = true;
                        break;
                    case "C1":
                        RNAV2All = true;
                        break;
                    case "C2":
                        RNAV2GNSS = true;
                        break;
                    case "C3":
                        RNAV2DMEDME = true;
                        break;
                    case "C4":
                        RNAV2DMEDMEIRU = true;
                        break;
                    case "D1":
                        RNAV1All = true;
                        break;
                    case "D2":
                        RNAV1GNSS = true;
                        break;
                    case "D3":
                        RNAV1DMEDME = true;
                        break;
                    case "D4":
                        RNAV1DMEDMEIRU = true;
                        break;
                    case "L1":
                        RNP4 = true;
                        break;
                    case "O1":
                        RNP1All = true;
                        break;
                    case "O2":
                        RNP1GNSS = true;
                        break;
                    case "O3":
                        RNP1DME = true;
                        break;
                    case "O4":
                        RNP1DMEIRU = true;
                        break;
                    case "S1":
                        RNPApproach = true;
                        break;
                    case "S2":
                        RNPApproachBAROVNAV = true;
                        break;
                    case "T1":
                        RNPARApproachWithRF = true;
                        break;
                    case "T2":
                        RNPARApproachWithoutRF = true;
                        break;
                    default:
                        // "A1Z9" sets RNAV10 and then fails on "Z9"; because the constructor
                        // throws, no partly filled object reaches the caller.
                        throw new ArgumentException($"Unknown equipment code: {pbnCode}");

                }
            }
        }
        /// <summary>
        /// convert this class to pbn string
        /// </summary>
        /// <returns>PBN string</returns>
        public override string ToString()
        {
            // Codes are appended in this fixed order whatever the input order was, so parsing
            // "S1A1" prints "A1S1". With no flag set the result is empty, and the string
            // constructor accepts that back as all-false.
            string pbn = "";
            if (RNAV10)
                pbn += "A1";
            if (RNAV5All)
                pbn += "B1";
            if (RNAV5GNSS)
                pbn += "B2";
            if (RNAV5DME)
                pbn += "B3";
            if (RNAV5VORDME)
                pbn += "B4";
            if (RNAV5INSOrIRS)
                pbn += "B5";
            if (RNAV5LoranC)
                pbn += "B6";
            if (RNAV2All)
                pbn += "C1";
            if (RNAV2GNSS)
                pbn += "C2";
            if (RNAV2DMEDME)
                pbn += "C3";
            if (RNAV2DMEDMEIRU)
                pbn += "C4";
            if (RNAV1All)
                pbn += "D1";
            if (RNAV1GNSS)
                pbn += "D2";
            if (RNAV1DMEDME)
                pbn += "D3";
            if (RNAV1DMEDMEIRU)
                pbn += "D4";
            if (RNP4)
                pbn += "L1";
            if (RNP1All)
                pbn += "O1";
            if (RNP1GNSS)
                pbn += "O2";
            if (RNP1DME)
                pbn += "O3";
            if (RNP1DMEIRU)
                pbn += "O4";
            if (RNPApproach)
                pbn += "S1";
            if (RNPApproachBAROVNAV)
                pbn += "S2";
            if (RNPARApproachWithRF)
                pbn += "T1";
            if (RNPARApproachWithoutRF)
                pbn += "T2";

            return pbn;
        }

        /// <summary>
        /// Only length parity is checked here, and the constructor's switch validates each pair:
        /// "A1B" fails here, while "Q9" passes and then throws as unknown.
        /// </summary>
        public static bool ValidatePerformanceString(string str)
        {
            return str.Length % 2 == 0;
        }


        /// <summary>
        /// Each flag below matches exactly one case in the constructor's switch and one append in
        /// ToString; a new flag must be added to both places to keep round trips intact.
        /// </summary>
        [DataMember]
        public bool RNAV10 { get; set; }
        [DataMember]
        public bool RNAV5All { get; set; }
        [DataMember]
        public bool RNAV5GNSS { get; set; }
        [DataMember]
        public bool RNAV5DME { get; set; }
        [DataMember]
        public bool RNAV5VORDME { get; set; }
        [DataMember]
        public bool RNAV5INSOrIRS { get; set; }
        [DataMember]
        public bool RNAV5LoranC { get; set; }
        [DataMember]
        public bool RNAV2All { get; set; }
        [DataMember]
        public bool RNAV2GNSS { get; set; }
        [DataMember]
        public bool RNAV2DMEDME { get; set; }
        [DataMember]
        public bool RNAV2DMEDMEIRU { get; set; }
        [DataMember]
        public bool RNAV1All { get; set; }
        [DataMember]
        public bool RNAV1GNSS { get; set; }
        [DataMember]
        public bool RNAV1DMEDME { get; set; }
        [DataMember]
        public bool RNAV1DMEDMEIRU { get; set; }
        [DataMember]
        public bool RNP4 { get; set; }
        [DataMember]
        public bool RNP1All { get; set; }
        [DataMember]
        public bool RNP1GNSS { get; set; }
        [DataMember]
        public bool RNP1DME { get; set; }
        [DataMember]
        public bool RNP1DMEIRU { get; set; }
        [DataMember]
        public bool RNPApproach { get; set; }
        [DataMember]
        public bool RNPApproachBAROVNAV { get; set; }
        [DataMember]
        public bool RNPARApproachWithRF { get; set; }
        [DataMember]
        public bool RNPARApproachWithoutRF { get; set; }
    }
}
