/*
 * Translates an aircraft's ATC filing data into the route service's client equipment model.
 * GetEquipment is the entry point. Aircraft equipment comes from two text sources: the PBN/ item
 * cut out of the space-joined other-information entries, and ATCInfo.Equipment. Surveillance
 * equipment comes from ATCInfo.SSR. Each capability flag is decided by finding its letter or
 * two-character code in the matching string. The methods hold no state, so they can be called in
 * any order, and the internal ones can also be called directly with an already extracted string.
 */
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.RoutesFetcher.Client;
using System;
using System.Linq;
using System.Text;
using RoutesClient = SelnoTix.RoutesFetcher.Client;

namespace SelnoTix.Controller.RouteDataController.RouteService
{
    /// <summary>
    /// Static and stateless; each converter builds a new client object on every call.
    /// </summary>
    public static class AircraftEquipmentHelper
    {

        #region IAircraft To RoutesFetch API ModelConverters
        /// <summary>
        /// Combines the two halves of the client model. A null aircraft still yields an Equipment
        /// object, because both helpers fall back to empty strings or to an object with nothing
        /// assigned.
        /// </summary>
        public static RoutesClient.Equipment GetEquipment(EAircraft aircraft)
        {
            RoutesClient.Equipment equipment = new RoutesClient.Equipment
            {
                AircraftEquipment = GetAircraftEquipment(aircraft),
                AircraftSurveillanceEquipment = GetAircraftSurveillanceEquipment(aircraft)
            };
            return equipment;
        }

        private static RoutesClient.AircraftEquipment GetAircraftEquipment(EAircraft aircraft)
        {
            // Both strings are extracted here and handed to the parsers. An empty string means no
            // flag derived from it is set true.
            var pbnString = GetAircraftOtherInfoPBNString(aircraft);
            var radioAndNavString = GetAircraftOtherInfoRadioAndNavString(aircraft);
            // NavigationEquipment, CommunicationEquipment and the datalink capability list start
            // as fixed "TEST" values; only NavigationEquipment can be replaced below.
            var acftEquipment = new RoutesClient.AircraftEquipment
            {
                PerformanceBasedNavigation = GetPerformanceBasedNavigation(pbnString),
                RadioAndNavEquipment = GetRadioAndNavEquipment(radioAndNavString),
                NavigationEquipment = "TEST",
                CommunicationEquipment = "TEST",
                Datalink = new RoutesClient.DatalinkCapabilities() { Capabilities = new string[] { "TEST" } },
            };
            // The two overrides run in this order, so when the equipment string holds both G and Z
            // the NAV/ text wins. For example, with PBN codes "A1B2" and equipment "SDGZ", G first
            // gives "PBN/A1B2", then Z replaces it with "NAV/SDGZ".
            if (acftEquipment.RadioAndNavEquipment.Gnss)
            {
                acftEquipment.NavigationEquipment = "PBN/" + GetAircraftOtherInfoPBNString(aircraft);
            }
            if (acftEquipment.RadioAndNavEquipment.Other)
            {
                // The NAV/ text is the whole ATCInfo.Equipment string, not an item taken from the
                // other-information entries.
                acftEquipment.NavigationEquipment = "NAV/" + GetAircraftOtherInfoRadioAndNavString(aircraft);
            }

            return acftEquipment;
        }

        /// <summary>
        /// Sets each of the 24 PBN flags by rescanning the same code string once per capability; a
        /// null or empty string leaves them all false. The "All" flags are true only for their own
        /// codes (B1, C1, D1, O1) and are never inferred from the sensor-specific codes.
        /// </summary>
        internal static RoutesClient.PerformanceBasedNavigation GetPerformanceBasedNavigation(string pbnString)
        {
            RoutesClient.PerformanceBasedNavigation perfBasedNavigation = new RoutesClient.PerformanceBasedNavigation
            {
                Rnav10 = IsAircraftEquipedWithSpecificPBNEquipment(pbnString, PBNCapabilities.RNAV10),
                Rnav5_All = IsAircraftEquipedWithSpecificPBNEquipment(pbnString, PBNCapabilities.RNAV5All),
                Rnav2_All = IsAircraftEquipedWithSpecificPBNEquipment(pbnString, PBNCapabilities.RNAV2All),
                Rnav1_All = IsAircraftEquipedWithSpecificPBNEquipment(pbnString, PBNCapabilities.RNAV1All),
                Rnp1_All = IsAircraftEquipedWithSpecificPBNEquipment(pbnString, PBNCapabilities.RNP1All),
                Rnp4 = IsAircraftEquipedWithSpecificPBNEquipment(pbnString, PBNCapabilities.RNP4),
                Rnp_Approach = IsAircraftEquipedWithSpecificPBNEquipment(pbnString, PBNCapabilities.RNPApproach),

                Rnav1_DMEDME = IsAircraftEquipedWithSpecificPBNEquipment(pbnString, PBNCapabilities.RNAV1DMEDME),
                Rnav1_DMEDMEIRU = IsAircraftEquipedWithSpecificPBNEquipment(pbnString, PBNCapabilities.RNAV1DMEDMEIRU),
                Rnav1_GNSS = IsAircraftEquipedWithSpecificPBNEquipment(pbnString, PBNCapabilities.RNAV1GNSS),
                Rnav2_DMEDME = IsAircraftEquipedWithSpecificPBNEquipment(pbnString, PBNCapabilities.RNAV2DMEDME),
                Rnav2_DMEDMEIRU = IsAircraftEquipedWithSpecificPBNEquipment(pbnString, PBNCapabilities.RNAV2DMEDMEIRU),
                Rnav2_GNSS = IsAircraftEquipedWithSpecificPBNEquipment(pbnString, PBNCapabilities.RNAV2GNSS),
                Rnav5_DME = IsAircraftEquipedWithSpecificPBNEquipment(pbnString, PBNCapabilities.RNAV5DME),
                Rnav5_GNSS = IsAircraftEquipedWithSpecificPBNEquipment(pbnString, PBNCapabilities.RNAV5GNSS),
                Rnav5_INS_Or_IRS = IsAircraftEquipedWithSpecificPBNEquipment(pbnString, PBNCapabilities.RNAV5INSOrIRS),
                Rnav5_LoranC = IsAircraftEquipedWithSpecificPBNEquipment(pbnString, PBNCapabilities.RNAV5LoranC),
                Rnav5_VORDME = IsAircraftEquipedWithSpecificPBNEquipment(pbnString, PBNCapabilities.RNAV5VORDME),
                Rnp1_DME = IsAircraftEquipedWithSpecificPBNEquipment(pbnString, PBNCapabilities.RNP1DME),
                Rnp1_DMEIRU = IsAircraftEquipedWithSpecificPBNEquipment(pbnString, PBNCapabilities.RNP1DMEIRU),
                Rnp1_GNSS = IsAircraftEquipedWithSpecificPBNEquipment(pbnString, PBNCapabilities.RNP1GNSS),
                Rnp_Approach_BAROVNAV = IsAircraftEquipedWithSpecificPBNEquipment(pbnString, PBNCapabilities.RNPApproachBAROVNAV),
                Rnp_AR_Approach_WithoutRF = IsAircraftEquipedWithSpecificPBNEquipment(pbnString, PBNCapabilities.RNPARApproachWithoutRF),
                Rnp_AR_Approach_WithRF = IsAircraftEquipedWithSpecificPBNEquipment(pbnString, PBNCapabilities.RNPARApproachWithRF),
            };
            return perfBasedNavigation;
        }


        /// <summary>
        /// Returns the code list of the first PBN/ item across all other-information entries, or an
        /// empty string. Example: entries "REG/X" and "PBN/A1B2 NAV/Y" join to "REG/X PBN/A1B2
        /// NAV/Y". Cutting from PBN/ to the next space gives "PBN/A1B2", and dropping the
        /// four-character prefix yields "A1B2".
        /// </summary>
        private static string GetAircraftOtherInfoPBNString(IEAircraft aircraft)
        {

            // A missing aircraft, ATC info or other-information list means no PBN data rather than
            // an error.
            if (aircraft == null || aircraft.ATCInfo == null || aircraft.ATCInfo.OtherInfo == null)
            {
                return string.Empty;
            }
            StringBuilder bldr = new StringBuilder();
            foreach (var item in aircraft.ATCInfo.OtherInfo)
            {
                // Entries are joined with single spaces and no leading space. An entry that adds
                // no text leaves the builder empty, so the next entry is appended without a
                // separator.
                if (bldr.Length == 0)
                {
                    bldr.Append(item.Information);
                    continue;
                }
                bldr.AppendFormat(" {0}", item.Information);

            }
            var otherInformationString = bldr.ToString();
            // An empty join and a join without a PBN/ marker both give an empty result, which the
            // flag parser treats as no capability.
            if (string.IsNullOrEmpty(otherInformationString))
            {
                return string.Empty;
            }
            if (otherInformationString.IndexOf("PBN/", StringComparison.Ordinal) < 0)
            {
                return string.Empty;
            }
            // Only the first PBN/ occurrence counts. The search is ordinal, so a lower-case "pbn/"
            // is not found.
            string pbnstr = otherInformationString.Substring(otherInformationString.IndexOf("PBN/", StringComparison.Ordinal));
            // A space ends the item; when none follows, the item runs to the end of the joined
            // text. Index 0 cannot match, because the string starts with PBN/.
            if (pbnstr.IndexOf(" ", StringComparison.Ordinal) > 0)
            {
                pbnstr = pbnstr.Substring(0, pbnstr.IndexOf(" ", StringComparison.Ordinal));
            }
            // Trimming cannot cut into the PBN/ prefix, so Substring(4) stays in range; "PBN/" on
            // its own gives an empty string.
            pbnstr = pbnstr.Trim().Substring(4);
            return pbnstr;

        }

        #region Aircraft Radio Nav Equipment
        /// <summary>
        /// Builds the radio and navigation flags from one equipment string. Single-letter flags go
        /// through the letter matcher, the ACARS, CPDLC and RTF sub-objects search for
        /// two-character codes, and the RCP flags are fixed. For "SDE1G", the letter matcher sets
        /// StandardEquipment, Vhf, Ils, Vor, Dme and Gnss, and the ACARS object gets FMCWPR.
        /// </summary>
        internal static RoutesClient.RadioAndNavEquipment GetRadioAndNavEquipment(string radioAndNavString)
        {
            RoutesClient.RadioAndNavEquipment radioAndNavEquipment = new RoutesClient.RadioAndNavEquipment
            {
                RcpEquipment = GetRCPEquipment(),
                AcarsEquipment = GetACARSEquipment(radioAndNavString),
                Adf = IsAircraftEquipedWithSpecificRadioAndNavEquipment(radioAndNavString, RadioAndNavEquipmentEnum.ADF),
                CpdlcEquipment = GetCPDLCEquipment(radioAndNavString),
                Dme = IsAircraftEquipedWithSpecificRadioAndNavEquipment(radioAndNavString, RadioAndNavEquipmentEnum.DME),
                GbasLandingSystem = IsAircraftEquipedWithSpecificRadioAndNavEquipment(radioAndNavString, RadioAndNavEquipmentEnum.GBASLandingSystem),
                Gnss = IsAircraftEquipedWithSpecificRadioAndNavEquipment(radioAndNavString, RadioAndNavEquipmentEnum.GNSS),
                Hfrtf = IsAircraftEquipedWithSpecificRadioAndNavEquipment(radioAndNavString, RadioAndNavEquipmentEnum.HFRTF),
                Ils = IsAircraftEquipedWithSpecificRadioAndNavEquipment(radioAndNavString, RadioAndNavEquipmentEnum.ILS),
                Ins = IsAircraftEquipedWithSpecificRadioAndNavEquipment(radioAndNavString, RadioAndNavEquipmentEnum.INS),
                Loran = IsAircraftEquipedWithSpecificRadioAndNavEquipment(radioAndNavString, RadioAndNavEquipmentEnum.LORAN),
                Lpv = IsAircraftEquipedWithSpecificRadioAndNavEquipment(radioAndNavString, RadioAndNavEquipmentEnum.LPV),
                Mls = IsAircraftEquipedWithSpecificRadioAndNavEquipment(radioAndNavString, RadioAndNavEquipmentEnum.MLS),
                Mnps = IsAircraftEquipedWithSpecificRadioAndNavEquipment(radioAndNavString, RadioAndNavEquipmentEnum.MNPS),
                Other = IsAircraftEquipedWithSpecificRadioAndNavEquipment(radioAndNavString, RadioAndNavEquipmentEnum.Other),
                Pbn = IsAircraftEquipedWithSpecificRadioAndNavEquipment(radioAndNavString, RadioAndNavEquipmentEnum.PBN),
                RtfEquipment = GetRTFEquipment(radioAndNavString),
                Rvsm = IsAircraftEquipedWithSpecificRadioAndNavEquipment(radioAndNavString, RadioAndNavEquipmentEnum.RVSM),
                StandardEquipment = IsAircraftEquipedWithSpecificRadioAndNavEquipment(radioAndNavString, RadioAndNavEquipmentEnum.StandardEquipment),
                Tacan = IsAircraftEquipedWithSpecificRadioAndNavEquipment(radioAndNavString, RadioAndNavEquipmentEnum.TACAN),
                Uhf = IsAircraftEquipedWithSpecificRadioAndNavEquipment(radioAndNavString, RadioAndNavEquipmentEnum.UHF),
                Vhf = IsAircraftEquipedWithSpecificRadioAndNavEquipment(radioAndNavString, RadioAndNavEquipmentEnum.VHF),
                Vhf833Spacing = IsAircraftEquipedWithSpecificRadioAndNavEquipment(radioAndNavString, RadioAndNavEquipmentEnum.VHF833Spacing),
                Vor = IsAircraftEquipedWithSpecificRadioAndNavEquipment(radioAndNavString, RadioAndNavEquipmentEnum.VOR)
            };
            return radioAndNavEquipment;
        }

        /// <summary>
        /// Returns all nine RCP flags false whatever the aircraft data; it reads no input.
        /// </summary>
        private static RoutesClient.RCPEquipment GetRCPEquipment()
        {
            RoutesClient.RCPEquipment rcpEquipment = new RoutesClient.RCPEquipment
            {
                Rcp1 = false,
                Rcp2 = false,
                Rcp3 = false,
                Rcp4 = false,
                Rcp5 = false,
                Rcp6 = false,
                Rcp7 = false,
                Rcp8 = false,
                Rcp9 = false
            };
            return rcpEquipment;
        }


        /// <summary>
        /// Each two-character code is searched anywhere in the string, independently of the others,
        /// so "SM1M3" sets both SATCOM_INMARSAT and SATCOM_IRDIUM. Unlike the letter matcher, these
        /// searches are not blocked by an N in the string.
        /// </summary>
        internal static RoutesClient.RTFEquipment GetRTFEquipment(string radioAndNavEquipmentString)
        {
            RoutesClient.RTFEquipment equipment = new RoutesClient.RTFEquipment();
            if (string.IsNullOrEmpty(radioAndNavEquipmentString))
            {
                return equipment;
            }
            if (radioAndNavEquipmentString.IndexOf("M1", StringComparison.Ordinal) >= 0)
            {
                equipment.SATCOM_INMARSAT = true;
            }

            if (radioAndNavEquipmentString.IndexOf("M2", StringComparison.Ordinal) >= 0)
            {
                equipment.SATCOM_MTSAT = true;
            }
            if (radioAndNavEquipmentString.IndexOf("M3", StringComparison.Ordinal) >= 0)
            {
                equipment.SATCOM_IRDIUM = true;
            }

            return equipment;
        }

        /// <summary>
        /// Uses the same substring scheme as RTF for E1, E2 and E3; a null or empty string returns
        /// the object with no flag set.
        /// </summary>
        internal static RoutesClient.ACARSEquipment GetACARSEquipment(string radioAndNavEquipmentString)
        {
            RoutesClient.ACARSEquipment equipment = new RoutesClient.ACARSEquipment();
            if (string.IsNullOrEmpty(radioAndNavEquipmentString))
            {
                return equipment;
            }
            if (radioAndNavEquipmentString.IndexOf("E1", StringComparison.Ordinal) >= 0)
            {
                equipment.FMCWPR = true;
            }

            if (radioAndNavEquipmentString.IndexOf("E2", StringComparison.Ordinal) >= 0)
            {
                equipment.DFIS = true;
            }
            if (radioAndNavEquipmentString.IndexOf("E3", StringComparison.Ordinal) >= 0)
            {
                equipment.PDC = true;
            }
            return equipment;
        }

        /// <summary>
        /// Searches for J1 to J7 anywhere in the string and sets one CPDLC flag per code found.
        /// Several can be set together: "J1J4" sets Atn_VDL_Mode2 and Fans1a_VDL_Mode2.
        /// </summary>
        internal static RoutesClient.CPDLCEquipment GetCPDLCEquipment(string radioAndNavEquipmentString)
        {
            RoutesClient.CPDLCEquipment cpdlcEquipment = new RoutesClient.CPDLCEquipment();
            if (string.IsNullOrEmpty(radioAndNavEquipmentString))
            {
                return cpdlcEquipment;
            }
            if (radioAndNavEquipmentString.IndexOf("J1", StringComparison.Ordinal) >= 0)
            {
                cpdlcEquipment.Atn_VDL_Mode2 = true;
            }

            if (radioAndNavEquipmentString.IndexOf("J2", StringComparison.Ordinal) >= 0)
            {
                cpdlcEquipment.Fans1a_HFDL = true;
            }
            if (radioAndNavEquipmentString.IndexOf("J3", StringComparison.Ordinal) >= 0)
            {
                cpdlcEquipment.Fans1a_VDL_ModeA = true;
            }
            if (radioAndNavEquipmentString.IndexOf("J4", StringComparison.Ordinal) >= 0)
            {
                cpdlcEquipment.Fans1a_VDL_Mode2 = true;
            }
            if (radioAndNavEquipmentString.IndexOf("J5", StringComparison.Ordinal) >= 0)
            {
                cpdlcEquipment.Fans1a_SATCOM_INMARSAT = true;
            }
            if (radioAndNavEquipmentString.IndexOf("J6", StringComparison.Ordinal) >= 0)
            {
                cpdlcEquipment.Fans1a_SATCOM_MTSAT = true;
            }
            if (radioAndNavEquipmentString.IndexOf("J7", StringComparison.Ordinal) >= 0)
            {
                cpdlcEquipment.Fans1a_SATCOM_IRDIUM = true;
            }

            return cpdlcEquipment;
        }
        /// <summary>
        /// Answers whether one equipment letter appears in the whole equipment string. The match is
        /// case-sensitive containment of a single character, so position and order do not matter.
        /// </summary>
        internal static bool IsAircraftEquipedWithSpecificRadioAndNavEquipment(string radioAndNavEquipmentString, RadioAndNavEquipmentEnum radioAndNavEquipment)
        {
            if (string.IsNullOrEmpty(radioAndNavEquipmentString))
            {
                return false;
            }
            // An N combined with any other letter makes every query false, including Nil; only the
            // exact string "N" gets past this guard.
            if (radioAndNavEquipmentString.Contains("N") && radioAndNavEquipmentString != "N")
            {
                return false;
            }
            switch (radioAndNavEquipment)
            {
                // Nil is true only for the exact string "N"; GetRadioAndNavEquipment does not ask
                // for it.
                case RadioAndNavEquipmentEnum.Nil:
                    return radioAndNavEquipmentString == "N";
                case RadioAndNavEquipmentEnum.StandardEquipment:
                    return radioAndNavEquipmentString.Contains("S");
                // S also counts toward VHF, ILS and VOR, so "S" alone makes all four of these
                // true, while "V" alone sets only VHF.
                case RadioAndNavEquipmentEnum.VHF:
                    return radioAndNavEquipmentString.Contains("S") || radioAndNavEquipmentString.Contains("V");
                case RadioAndNavEquipmentEnum.GBASLandingSystem:
                    return radioAndNavEquipmentString.Contains("A");
                case RadioAndNavEquipmentEnum.LPV:
                    return radioAndNavEquipmentString.Contains("B");
                case RadioAndNavEquipmentEnum.LORAN:
                    return radioAndNavEquipmentString.Contains("C");
                case RadioAndNavEquipmentEnum.DME:
                    return radioAndNavEquipmentString.Contains("D");
                case RadioAndNavEquipmentEnum.ADF:
                    return radioAndNavEquipmentString.Contains("F");
                case RadioAndNavEquipmentEnum.GNSS:
                    return radioAndNavEquipmentString.Contains("G");
                case RadioAndNavEquipmentEnum.HFRTF:
                    return radioAndNavEquipmentString.Contains("H");
                case RadioAndNavEquipmentEnum.INS:
                    return radioAndNavEquipmentString.Contains("I");
                case RadioAndNavEquipmentEnum.MLS:
                    return radioAndNavEquipmentString.Contains("K");
                case RadioAndNavEquipmentEnum.ILS:
                    return radioAndNavEquipmentString.Contains("S") || radioAndNavEquipmentString.Contains("L");
                case RadioAndNavEquipmentEnum.VOR:
                    return radioAndNavEquipmentString.Contains("S") || radioAndNavEquipmentString.Contains("O");
                case RadioAndNavEquipmentEnum.PBN:
                    return radioAndNavEquipmentString.Contains("R");
                case RadioAndNavEquipmentEnum.TACAN:
                    return radioAndNavEquipmentString.Contains("T");
                case RadioAndNavEquipmentEnum.UHF:
                    return radioAndNavEquipmentString.Contains("U");
                case RadioAndNavEquipmentEnum.RVSM:
                    return radioAndNavEquipmentString.Contains("W");
                case RadioAndNavEquipmentEnum.MNPS:
                    return radioAndNavEquipmentString.Contains("X");
                case RadioAndNavEquipmentEnum.VHF833Spacing:
                    return radioAndNavEquipmentString.Contains("Y");
                case RadioAndNavEquipmentEnum.Other:
                    return radioAndNavEquipmentString.Contains("Z");
                // Any enum value without a case here returns false.
                default:
                    return false;
            }
        }




        /// <summary>
        /// Reads the PBN string as consecutive two-character codes from index 0 and returns true as
        /// soon as a code maps to the requested capability; unknown codes are skipped. Example:
        /// "A1D2O2" is read as A1, D2, O2, so RNAV10, RNAV1GNSS and RNP1GNSS are true and RNAV1All
        /// is false.
        /// </summary>
        internal static bool IsAircraftEquipedWithSpecificPBNEquipment(string aircraftPbnInfo, PBNCapabilities specificPBNEquipment)
        {
            if (string.IsNullOrEmpty(aircraftPbnInfo))
            {
                return false;
            }
            // The loop condition stops before a lone trailing character, so "A1B" checks only A1.
            // Pairs start at even offsets, so a stray extra character shifts every later pair:
            // "XA1" is read as XA only.
            for( int counter = 0; counter + 1 < aircraftPbnInfo.Length; counter += 2)
            {
              string pbnEquipItem = aircraftPbnInfo.Substring(counter, 2);
                switch (pbnEquipItem)
                {
                    case "A1":
                        if (specificPBNEquipment == PBNCapabilities.RNAV10)
                        {
                            return true;
                        }
                        // The break leaves only the switch, so a code for some other capability
                        // lets the loop move on to the next pair.
                        break;

                    case "B1":
                        if (specificPBNEquipment == PBNCapabilities.RNAV5All)
                        {
                            return true;
                        }
                        break;

                    case "B2":
                        if (specificPBNEquipment == PBNCapabilities.RNAV5GNSS)
                        {
                            return true;
                        }
                        break;
                    case "B3":
                        if (specificPBNEquipment == PBNCapabilities.RNAV5DME)
                        {
                            return true;
                        }
                        break;
                    case "B4":
                        if (specificPBNEquipment == PBNCapabilities.RNAV5VORDME)
                        {
                            return true;
                        }
                        break;

                    case "B5":
                        if (specificPBNEquipment == PBNCapabilities.RNAV5INSOrIRS)
                        {
                            return true;
                        }
                        break;

                    case "B6":
                        if (specificPBNEquipment == PBNCapabilities.RNAV5LoranC)
                        {
                            return true;
                        }
                        break;

                    case "C1":
                        if (specificPBNEquipment == PBNCapabilities.RNAV2All)
                        {
                            return true;
                        }
                        break;

                    case "C2":
                        if (specificPBNEquipment == PBNCapabilities.RNAV2GNSS)
                        {
                            return true;
                        }
                        break;

                    case "C3":
                        if (specificPBNEquipment == PBNCapabilities.RNAV2DMEDME)
                        {
                            return true;
                        }
                        break;

                    case "C4":
                        if (specificPBNEquipment == PBNCapabilities.RNAV2DMEDMEIRU)
                        {
                            return true;
                        }
                        break;
                    case "D1":
                        if (specificPBNEquipment == PBNCapabilities.RNAV1All)
                        {
                            return true;
                        }
                        break;

                    case "D2":
                        if (specificPBNEquipment == PBNCapabilities.RNAV1GNSS)
                        {
                            return true;
                        }
                        break;

                    case "D3":
                        if (specificPBNEquipment == PBNCapabilities.RNAV1DMEDME)
                        {
                            return true;
                        }
                        break;

                    case "D4":
                        if (specificPBNEquipment == PBNCapabilities.RNAV1DMEDMEIRU)
                        {
                            return true;
                        }
                        break;

                    case "L1":
                        if (specificPBNEquipment == PBNCapabilities.RNP4)
                        {
                            return true;
                        }
                        break;

                    case "O1":
                        if (specificPBNEquipment == PBNCapabilities.RNP1All)
                        {
                            return true;
                        }
                        break;

                    case "O2":
                        if (specificPBNEquipment == PBNCapabilities.RNP1GNSS)
                        {
                            return true;
                        }
                        break;

                    case "O3":
                        if (specificPBNEquipment == PBNCapabilities.RNP1DME)
                        {
                            return true;
                        }
                        break;

                    case "O4":
                        if (specificPBNEquipment == PBNCapabilities.RNP1DMEIRU)
                        {
                            return true;
                        }
                        break;

                    case "S1":
                        if (specificPBNEquipment == PBNCapabilities.RNPApproach)
                        {
                            return true;
                        }
                        break;
                    case "S2":
                        if (specificPBNEquipment == PBNCapabilities.RNPApproachBAROVNAV)
                        {
                            return true;
                        }
                        break;

                    case "T1":
                        if (specificPBNEquipment == PBNCapabilities.RNPARApproachWithRF)
                        {
                            return true;
                        }
                        break;

                    case "T2":
                        if (specificPBNEquipment == PBNCapabilities.RNPARApproachWithoutRF)
                        {
                            return true;
                        }
                        break;
                    default:
                        break;

                }

            }
            // No pair matched, which also covers strings shorter than two characters.
            return false;
        }

        /// <summary>
        /// A missing aircraft, ATC info or equipment value each give an empty string, which the
        /// parsers treat as no equipment.
        /// </summary>
        private static string GetAircraftOtherInfoRadioAndNavString(IEAircraft aircraft)
        {
            return aircraft?.ATCInfo?.Equipment ?? "";
        }

        #endregion
        /// <summary>
        /// Builds the surveillance flags from ATCInfo.SSR alone. When ATC info exists, ModeA and
        /// ModeAC are set false whatever the SSR string contains.
        /// </summary>
        private static RoutesClient.AircraftSurveillanceEquipment GetAircraftSurveillanceEquipment(EAircraft aircraft)
        {
            RoutesClient.AircraftSurveillanceEquipment acftSuvlnceEquipment = new RoutesClient.AircraftSurveillanceEquipment() { };
            // Without ATC info the object is returned with no property assigned, so ModeS and
            // AdsCapabilities keep the client type's defaults.
            if (aircraft == null || aircraft.ATCInfo == null)
            {
                return acftSuvlnceEquipment;
            }

            string ssrEquipmentString = aircraft.ATCInfo.SSR;
            acftSuvlnceEquipment.AdsCapabilities = GetADSCapabilities(ssrEquipmentString);
            acftSuvlnceEquipment.ModeA = false;
            acftSuvlnceEquipment.ModeAC = false;
            acftSuvlnceEquipment.ModeS = GetModeS(ssrEquipmentString);
            return acftSuvlnceEquipment;
        }

        /// <summary>
        /// Sets one ADS flag per two-character code found anywhere in the SSR string; for example,
        /// "EB1D1" gives Adsb_1090_Out and Adsc_FANS1A.
        /// </summary>
        private static RoutesClient.ADSCapabilities GetADSCapabilities(string ssrString)
        {
            RoutesClient.ADSCapabilities aDSCapabilities = new RoutesClient.ADSCapabilities();
            if (string.IsNullOrEmpty(ssrString))
            {
                return aDSCapabilities;
            }
            if (ssrString.IndexOf("B1", StringComparison.Ordinal) >= 0)
            {
                aDSCapabilities.Adsb_1090_Out = true;
            }
            if (ssrString.IndexOf("B2", StringComparison.Ordinal) >= 0)
            {
                aDSCapabilities.Adsb_1090_InOut = true;
            }
            if (ssrString.IndexOf("U1", StringComparison.Ordinal) >= 0)
            {
                aDSCapabilities.Adsb_UAT_Out = true;
            }
            if (ssrString.IndexOf("U2", StringComparison.Ordinal) >= 0)
            {
                aDSCapabilities.Adsb_UAT_InOut = true;
            }
            if (ssrString.IndexOf("V1", StringComparison.Ordinal) >= 0)
            {
                aDSCapabilities.Adsb_VDL_Mode4_Out = true;
            }
            if (ssrString.IndexOf("V2", StringComparison.Ordinal) >= 0)
            {
                aDSCapabilities.Adsb_VDL_Mode4_OutIn = true;
            }
            if (ssrString.IndexOf("D1", StringComparison.Ordinal) >= 0)
            {
                aDSCapabilities.Adsc_FANS1A = true;
            }
            if (ssrString.IndexOf("G1", StringComparison.Ordinal) >= 0)
            {
                aDSCapabilities.Adsc_ATN = true;
            }
            return aDSCapabilities;
        }

        /// <summary>
        /// Derives the mode S flags from single letters of the SSR string, checked in the order E,
        /// H, I, L, P, S, X. Each matching block writes its flags in turn, so later letters
        /// override earlier ones, and any flag no block touches keeps the client type's default.
        /// </summary>
        internal static RoutesClient.AircraftModeSCapabilities GetModeS(string ssrString)
        {
            RoutesClient.AircraftModeSCapabilities modes = new RoutesClient.AircraftModeSCapabilities();
            if (string.IsNullOrEmpty(ssrString))
            {
                return modes;
            }
            if (ssrString.IndexOf("E", StringComparison.Ordinal) >= 0)
            {
                modes.ModeSCapable = true;
                modes.AircraftIdentification = true;
                modes.PressureAltitude = true;
                modes.ExtendedSquitterADSB = true;
            }
            if (ssrString.IndexOf("H", StringComparison.Ordinal) >= 0)
            {
                modes.ModeSCapable = true;
                modes.AircraftIdentification = true;
                modes.PressureAltitude = true;
                modes.EnhancedSurveillance = true;
            }
            if (ssrString.IndexOf("I", StringComparison.Ordinal) >= 0)
            {
                modes.ModeSCapable = true;
                modes.AircraftIdentification = true;
                modes.PressureAltitude = false;
                modes.ExtendedSquitterADSB = false;
                modes.EnhancedSurveillance = false;

            }
            if (ssrString.IndexOf("L", StringComparison.Ordinal) >= 0)
            {
                modes.ModeSCapable = true;
                modes.AircraftIdentification = true;
                modes.PressureAltitude = true;
                modes.ExtendedSquitterADSB = true;
                modes.EnhancedSurveillance = true;
            }
            // P leaves AircraftIdentification unassigned, so "P" alone gives ModeSCapable and
            // PressureAltitude without setting identification.
            if (ssrString.IndexOf("P", StringComparison.Ordinal) >= 0)
            {
                modes.ModeSCapable = true;
                modes.PressureAltitude = true;

            }
            if (ssrString.IndexOf("S", StringComparison.Ordinal) >= 0)
            {
                modes.ModeSCapable = true;
                modes.AircraftIdentification = true;
                modes.PressureAltitude = true;

            }
            // X alone sets ModeSCapable and nothing else.
            if (ssrString.IndexOf("X", StringComparison.Ordinal) >= 0)
            {
                modes.ModeSCapable = true;
            }
            return modes;
        }
        #endregion
    }
}
