/*
 * Parses a line-based, semicolon-separated text record into a string dictionary once, when the
 * object is built, and exposes each entry through read-only properties named after FLTCode
 * members. The constructor stores the raw text, then SortFLTCodes walks its lines. A plain line
 * becomes a key/value pair split at its first ';'. A line opening with START<name> collects the
 * following lines verbatim until a line beginning END<name>, and stores that whole block under the
 * START line's key. Every named property and both airport-list methods read FLTCodes through
 * GetNullableValueFromFLTCodes at call time, and RawData is never parsed again after construction.
 */
namespace SelnoTix.Domain.ASFlight.Entity.PPSEXE
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text;
    using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE;

    /// <summary>
    /// Implements IFLT by computing every property and airport list on each call from FLTCodes,
    /// with no caching of results.
    /// </summary>
    public class FLTLog : IFLT
    {
        /// <summary>
        /// Order matters: RawData must be assigned before SortFLTCodes runs, because the parser
        /// reads this.RawData and not its argument. A null argument makes the Split call throw
        /// NullReferenceException.
        /// </summary>
        public FLTLog(string fltstring)
        {
            this.FLTCodes = new Dictionary<string, string>();

            this.RawData = fltstring;

            this.SortFLTCodes(fltstring);
          
        }

        /// <summary>
        /// Keys use the default case-sensitive string comparison. The public setter lets callers
        /// replace the dictionary, and since every property reads it live, a replacement changes
        /// all later results.
        /// </summary>
        public Dictionary<string, string> FLTCodes { get; set; }

        /// <summary>
        /// Holds the text exactly as passed in. Assigning a new value later does not re-run
        /// parsing, so FLTCodes keeps the entries from the original text.
        /// </summary>
        public string RawData { get; set; }

        private void SortFLTCodes(string fltstring)
        {
            // Each character of Environment.NewLine acts as a separator on its own. Where that is
            // CRLF, CR and LF each end a line. Blank lines are dropped in every case, so no line
            // handled below is empty or contains those characters.
            string[] linedata = this.RawData.Split(Environment.NewLine.ToCharArray(), StringSplitOptions.RemoveEmptyEntries);

            // True while a START block is open. While it is set, lines are appended to doce
            // instead of being parsed as key/value pairs.
            bool Readdoce = false;
            StringBuilder doce = new StringBuilder();
            // Shared by both branches: it holds the block key while a block is open and the
            // current line's key otherwise.
            string key = "";

            // Reassigned for every plain line before it is stored, so a value never carries over
            // from an earlier line.
            string nullableValue = null;
            
            int linenumber = 0;

         
            // Both are overwritten on each START line. FLTSectionEnd is the marker that closes the
            // block currently open.
            string FLTSectionStart = "START";
            string FLTSectionEnd = "END";

            foreach (string line in linedata)
            {
                // Any line that begins with START and has no space right after it opens a block,
                // even if it contains ';' or a block is already open. This test runs first, so a
                // second START inside an open block drops the unfinished text and restarts
                // collection under the new key. A line such as "START X;1", with the space, is
                // parsed as an ordinary key/value line instead.
                if (line.StartsWith("START") && !line.StartsWith("START "))
                {
                    Readdoce = true;
                    // Example: "STARTETOPS" gives the name "ETOPS" and the closing marker
                    // "ENDETOPS". Every "START" in the line is removed but ';' is not, so an
                    // opening line "STARTETOPS;" needs a closing line that begins "ENDETOPS;".
                    FLTSectionStart = line.Replace("START", "");
                    FLTSectionEnd = "END" + FLTSectionStart;
                    doce = new StringBuilder();
                    // The key keeps the START prefix and loses every ';' and any surrounding
                    // whitespace. So "STARTETOPS" is stored under "STARTETOPS", matching
                    // FLTCode.STARTETOPS, while "STARTTLR;x" would be stored under "STARTTLRx".
                    key = line.Trim().Replace(Environment.NewLine, "").Replace(";", "");
                }
                else if (Readdoce && line.StartsWith(FLTSectionEnd))
                {
                    // The closing test only needs the line to start with the marker, so "ENDETOPS
                    // extra" also closes the block. END lines that do not match the open block's
                    // marker are kept as block content.
                    Readdoce = false;
                    FLTSectionEnd = "END";
                    // Add throws ArgumentException when the key already exists, for example when
                    // the same block appears twice or a plain line with that key came earlier. The
                    // stored text ends with a line break, because each body line is appended with
                    // one. A block still open when the data ends is never stored.
                    this.FLTCodes.Add(key, doce.ToString());
                }
                else
                {
                    if (Readdoce)
                    {
                        // Body lines are kept verbatim, without splitting on ';' or trimming.
                        doce.Append(line + Environment.NewLine);
                    }
                    else
                    {
                       
                        // Split always returns at least one element, so itemarray[0] exists even
                        // for a line without ';'.
                        string[] itemarray = line.Split(";".ToCharArray(), StringSplitOptions.None);
                        if (itemarray != null && itemarray.Length > 0)
                        {
                            key = itemarray[0].Replace(";", string.Empty);
                            // Everything after the first ';' is kept with its ';' separators. For
                            // example, "ROUTE;A;B" stores "A;B" under "ROUTE".
                            if (itemarray.Length > 1)
                            {
                                StringBuilder sb = new StringBuilder();
                                for (int i = 1; i < itemarray.Length; i++)
                                {
                                    if (i > 1)
                                    {
                                        sb.Append(';');
                                    }

                                    sb.Append(itemarray[i]);
                                }

                                nullableValue = sb.ToString();
                            }
                            else
                            {
                                // A line without ';', such as "STATUS", is stored with a null
                                // value, which readers cannot tell apart from a missing key.
                                nullableValue = null;
                            }

                            // Only the key is trimmed, not the value, so "DEP ; EDDF" stores "
                            // EDDF" under "DEP". For plain lines the first occurrence of a key
                            // wins and later duplicates are ignored without error, unlike block
                            // keys.
                            if (!FLTCodes.ContainsKey(key.Trim()))
                            {
                                FLTCodes.Add(key.Trim(), nullableValue);
                            }

                        }
                    }

                    linenumber++;
                }
            }
        }

        /// <summary>
        /// Looks up the key equal to the enum member's name as given by ToString, case-sensitively,
        /// so FLTCode.DEP reads the entry parsed from a "DEP;..." line. Returns null both when no
        /// such line exists and when the line had no ';'. For a block key it returns the whole
        /// multi-line body.
        /// </summary>
        public string GetNullableValueFromFLTCodes(FLTCode code)
        {
            string nullablecode = code.ToString();
            if (FLTCodes.Keys.Contains(nullablecode))
            {
                return FLTCodes[nullablecode];
            }
            return null;
        }

       

        /// <summary>
        /// Reads the STARTETOPS block body and turns each non-empty line into an ETOPAirport
        /// holding only that line's first four characters; the rest of the line is ignored. Returns
        /// an empty list when the block is absent or empty. Every line must have at least four
        /// characters, otherwise Substring throws ArgumentOutOfRangeException. Example: body "ABCD
        /// 120" plus "WXYZ", each followed by a line break, yields two airports, "ABCD" and "WXYZ".
        /// </summary>
        public List<IETOPAirport> GetETOPSAirports()
        {
            var ETOPAirports = new List<IETOPAirport>();

            string strETOPCodeValues = this.STARTETOPS;
            if (!string.IsNullOrEmpty(strETOPCodeValues))
            {
                // The body was stored with Environment.NewLine after each line, so this split
                // recovers the original lines and discards the trailing empty entry.
                string[] codes = strETOPCodeValues.Split(Environment.NewLine.ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                if (codes != null && codes.Any())
                {
                    foreach (var codeline in codes)
                    {
                        ETOPAirports.Add(new ETOPAirport() { ICAO = codeline.Substring(0, 4) });
                    }
                }
            }

            return ETOPAirports;
        }

        /// <summary>
        /// Same parsing as GetETOPSAirports, applied to the STARTADEQUATE block and producing
        /// AdequateAirport items. The same four-character minimum per line applies.
        /// </summary>
        public List<IAdequateAirport> GetAdequateAirports()
        {
            var AdequateAirports = new List<IAdequateAirport>();

            string strAdequateValues = this.STARTADEQUATE;
            if (!string.IsNullOrEmpty(strAdequateValues))
            {
                string[] codes = strAdequateValues.Split(Environment.NewLine.ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                if (codes != null && codes.Any())
                {
                    foreach (var codeline in codes)
                    {
                        AdequateAirports.Add(new AdequateAirport() { ICAO = codeline.Substring(0, 4) });
                    }
                }
            }

            return AdequateAirports;
        }

        /// <summary>
        /// Every property from here on is computed on each get. It returns the raw string stored
        /// under the key spelled exactly like the property, with no conversion, so numbers, flags
        /// and dates stay text.
        /// </summary>
        public string PPSFLTVER
        {
            get => GetNullableValueFromFLTCodes(FLTCode.PPSFLTVER);
        }

        public string CBUSER
        {
            get => GetNullableValueFromFLTCodes(FLTCode.CBUSER);
        }

        public string STATUS
        {
            get => GetNullableValueFromFLTCodes(FLTCode.STATUS);
        }

        /// <summary>
        /// Returned as the text after "DOF;"; no date parsing happens here.
        /// </summary>
        public string DOF
        {
            get => GetNullableValueFromFLTCodes(FLTCode.DOF);
        }

        public string DEP
        {
            get => GetNullableValueFromFLTCodes(FLTCode.DEP);
        }

        public string DEST
        {
            get => GetNullableValueFromFLTCodes(FLTCode.DEST);
        }

        public string ALT
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ALT);
        }

        public string ALT2
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ALT2);
        }

        public string ERA
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ERA);
        }

        public string TOALT
        {
            get => GetNullableValueFromFLTCodes(FLTCode.TOALT);
        }

        public string ROUTEID
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ROUTEID);
        }

        public string RUTENAME
        {
            get => GetNullableValueFromFLTCodes(FLTCode.RUTENAME);
        }

        public string ROUTEREMARK
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ROUTEREMARK);
        }

        public string ATC
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ATC);
        }

        public string ATCA1
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ATCA1);
        }

        public string ATCA2
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ATCA2);
        }

        public string ATCATO
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ATCATO);
        }

        public string ACFT
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ACFT);
        }

        public string CMD
        {
            get => GetNullableValueFromFLTCodes(FLTCode.CMD);
        }

        public string COP
        {
            get => GetNullableValueFromFLTCodes(FLTCode.COP);
        }

        public string ACM
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ACM);
        }

        public string ACM2
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ACM2);
        }

        public string CA1
        {
            get => GetNullableValueFromFLTCodes(FLTCode.CA1);
        }

        public string CA2
        {
            get => GetNullableValueFromFLTCodes(FLTCode.CA2);
        }

        public string CA3
        {
            get => GetNullableValueFromFLTCodes(FLTCode.CA3);
        }

        public string CA4
        {
            get => GetNullableValueFromFLTCodes(FLTCode.CA4);
        }

        public string CA5
        {
            get => GetNullableValueFromFLTCodes(FLTCode.CA5);
        }

        public string DISP
        {
            get => GetNullableValueFromFLTCodes(FLTCode.DISP);
        }

        public string ATCCALLSIGN
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ATCCALLSIGN);
        }

        public string FLT
        {
            get => GetNullableValueFromFLTCodes(FLTCode.FLT);
        }

        public string STD
        {
            get => GetNullableValueFromFLTCodes(FLTCode.STD);
        }

        public string STA
        {
            get => GetNullableValueFromFLTCodes(FLTCode.STA);
        }

        /// <summary>
        /// Example: a line "PAX;150" makes this return the string "150", and "PAX;150;x" returns
        /// "150;x".
        /// </summary>
        public string PAX
        {
            get => GetNullableValueFromFLTCodes(FLTCode.PAX);
        }

        public string TOTALPAXWEIGHT
        {
            get => GetNullableValueFromFLTCodes(FLTCode.TOTALPAXWEIGHT);
        }

        public string PAXM
        {
            get => GetNullableValueFromFLTCodes(FLTCode.PAXM);
        }

        public string PAXF
        {
            get => GetNullableValueFromFLTCodes(FLTCode.PAXF);
        }

        public string PAXC
        {
            get => GetNullableValueFromFLTCodes(FLTCode.PAXC);
        }

        public string PAXI
        {
            get => GetNullableValueFromFLTCodes(FLTCode.PAXI);
        }

        public string FL
        {
            get => GetNullableValueFromFLTCodes(FLTCode.FL);
        }

        public string FLA1
        {
            get => GetNullableValueFromFLTCodes(FLTCode.FLA1);
        }

        public string FLA2
        {
            get => GetNullableValueFromFLTCodes(FLTCode.FLA2);
        }

        public string FLATO
        {
            get => GetNullableValueFromFLTCodes(FLTCode.FLATO);
        }

        public string CARGO
        {
            get => GetNullableValueFromFLTCodes(FLTCode.CARGO);
        }

        public string LASTCARGOVALUE
        {
            get => GetNullableValueFromFLTCodes(FLTCode.LASTCARGOVALUE);
        }

        public string FMSUPLOAD
        {
            get => GetNullableValueFromFLTCodes(FLTCode.FMSUPLOAD);
        }

        public string FMSIDENT
        {
            get => GetNullableValueFromFLTCodes(FLTCode.FMSIDENT);
        }

        public string EROPS
        {
            get => GetNullableValueFromFLTCodes(FLTCode.EROPS);
        }

        public string AUTOMAN
        {
            get => GetNullableValueFromFLTCodes(FLTCode.AUTOMAN);
        }

        public string UNIQUEID
        {
            get => GetNullableValueFromFLTCodes(FLTCode.UNIQUEID);
        }

        public string COMPANYFUEL
        {
            get => GetNullableValueFromFLTCodes(FLTCode.COMPANYFUEL);
        }

        public string FUELPOLICYCODE
        {
            get => GetNullableValueFromFLTCodes(FLTCode.FUELPOLICYCODE);
        }

        public string FUELPOLICYVALUE
        {
            get => GetNullableValueFromFLTCodes(FLTCode.FUELPOLICYVALUE);
        }

        /// <summary>
        /// The lookup is case-sensitive, so only a line keyed exactly "SCHGuid" fills this;
        /// "SCHGUID" would not match. The same holds for the other mixed-case keys below.
        /// </summary>
        public string SCHGuid
        {
            get => GetNullableValueFromFLTCodes(FLTCode.SCHGuid);
        }

        public string ISRCFFLIGHT
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ISRCFFLIGHT);
        }

        public string RCFAIRPORT
        {
            get => GetNullableValueFromFLTCodes(FLTCode.RCFAIRPORT);
        }

        public string ISERAFLIGHT
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ISERAFLIGHT);
        }

        public string ERAAIRPORT
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ERAAIRPORT);
        }

        public string ISEROPSETOPS
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ISEROPSETOPS);
        }

        /// <summary>
        /// Returns the whole body between the STARTETOPS and ENDETOPS lines, each line followed by
        /// a line break, rather than a single value. GetETOPSAirports parses it. A plain
        /// "STARTETOPS;x" line would instead open a block keyed "STARTETOPSx", leaving this null.
        /// </summary>
        public string STARTETOPS
        {
            get => GetNullableValueFromFLTCodes(FLTCode.STARTETOPS);
        }

        public string EROPSALT
        {
            get => GetNullableValueFromFLTCodes(FLTCode.EROPSALT);
        }

        public string ETOPSMIN
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ETOPSMIN);
        }

        public string ETOPSMILES
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ETOPSMILES);
        }

        /// <summary>
        /// Block text in the same form as STARTETOPS; GetAdequateAirports splits it into airports.
        /// </summary>
        public string STARTADEQUATE
        {
            get => GetNullableValueFromFLTCodes(FLTCode.STARTADEQUATE);
        }

        public string WINDTYPE
        {
            get => GetNullableValueFromFLTCodes(FLTCode.WINDTYPE);
        }

        public string WINDVALUE
        {
            get => GetNullableValueFromFLTCodes(FLTCode.WINDVALUE);
        }

        public string ACFTCONFIG
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ACFTCONFIG);
        }

        public string CARGODISTR
        {
            get => GetNullableValueFromFLTCodes(FLTCode.CARGODISTR);
        }

        public string FUELDISTR
        {
            get => GetNullableValueFromFLTCodes(FLTCode.FUELDISTR);
        }

        public string CREWDISTR
        {
            get => GetNullableValueFromFLTCodes(FLTCode.CREWDISTR);
        }

        public string PAXDISTR
        {
            get => GetNullableValueFromFLTCodes(FLTCode.PAXDISTR);
        }

        public string PAXNDISTR
        {
            get => GetNullableValueFromFLTCodes(FLTCode.PAXNDISTR);
        }

        public string CLIMBPROFILE
        {
            get => GetNullableValueFromFLTCodes(FLTCode.CLIMBPROFILE);
        }

        public string CRUISEPROFILE
        {
            get => GetNullableValueFromFLTCodes(FLTCode.CRUISEPROFILE);
        }

        public string DESCENDPROFILE
        {
            get => GetNullableValueFromFLTCodes(FLTCode.DESCENDPROFILE);
        }

        public string TAKEOFFALTERNATE
        {
            get => GetNullableValueFromFLTCodes(FLTCode.TAKEOFFALTERNATE);
        }

        public string MINCONTFUEL
        {
            get => GetNullableValueFromFLTCodes(FLTCode.MINCONTFUEL);
        }

        public string CONTINGENCYPERCENTAGE
        {
            get => GetNullableValueFromFLTCodes(FLTCode.CONTINGENCYPERCENTAGE);
        }

        public string INCLUDECONTIGENCYINTIME
        {
            get => GetNullableValueFromFLTCodes(FLTCode.INCLUDECONTIGENCYINTIME);
        }

        public string DEFAULTSIDDISTANCE
        {
            get => GetNullableValueFromFLTCodes(FLTCode.DEFAULTSIDDISTANCE);
        }

        public string DEFAULTSTARDISTANCE
        {
            get => GetNullableValueFromFLTCodes(FLTCode.DEFAULTSTARDISTANCE);
        }

        public string LSS
        {
            get => GetNullableValueFromFLTCodes(FLTCode.LSS);
        }
        
        public string ALTERNATRCRUISEPROFILEINDEX
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ALTERNATRCRUISEPROFILEINDEX);
        }

        public string SEONCDALTERNATRCRUISEPROFILEINDEX
        {
            get => GetNullableValueFromFLTCodes(FLTCode.SEONCDALTERNATRCRUISEPROFILEINDEX);
        }

        /// <summary>
        /// Needs the exact mixed-case key "FLOMLoweredWeight" in the data.
        /// </summary>
        public string FLOMLoweredWeight
        {
            get => GetNullableValueFromFLTCodes(FLTCode.FLOMLoweredWeight);
        }

        public string PAXTYPESTRING
        {
            get => GetNullableValueFromFLTCodes(FLTCode.PAXTYPESTRING);
        }

        public string TAXIFUEL
        {
            get => GetNullableValueFromFLTCodes(FLTCode.TAXIFUEL);
        }

        public string TAXITIME
        {
            get => GetNullableValueFromFLTCodes(FLTCode.TAXITIME);
        }

        public string MINALTFUEL
        {
            get => GetNullableValueFromFLTCodes(FLTCode.MINALTFUEL);
        }

        public string DESTAPPROACHFUEL
        {
            get => GetNullableValueFromFLTCodes(FLTCode.DESTAPPROACHFUEL);
        }

        public string ALTAPPROACHFUEL
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ALTAPPROACHFUEL);
        }

        public string ATCOTHERINFO
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ATCOTHERINFO);
        }

        public string CREWNAMES
        {
            get => GetNullableValueFromFLTCodes(FLTCode.CREWNAMES);
        }

        public string CREWIDNUMBERS
        {
            get => GetNullableValueFromFLTCodes(FLTCode.CREWIDNUMBERS);
        }

        public string CREWGSM
        {
            get => GetNullableValueFromFLTCodes(FLTCode.CREWGSM);
        }

        public string ATCEQUIP
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ATCEQUIP);
        }

        public string ATCSSR
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ATCSSR);
        }

        public string ATCTYPEOFFLIGHT
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ATCTYPEOFFLIGHT);
        }

        public string USESIDSTARINATC
        {
            get => GetNullableValueFromFLTCodes(FLTCode.USESIDSTARINATC);
        }

        public string ATCRULE
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ATCRULE);
        }

        public string AIRCRAFTSOURCE
        {
            get => GetNullableValueFromFLTCodes(FLTCode.AIRCRAFTSOURCE);
        }

        public string STAYTIME
        {
            get => GetNullableValueFromFLTCodes(FLTCode.STAYTIME);
        }

        public string STAYFUEL
        {
            get => GetNullableValueFromFLTCodes(FLTCode.STAYFUEL);
        }

        public string STAYINFO
        {
            get => GetNullableValueFromFLTCodes(FLTCode.STAYINFO);
        }

        /// <summary>
        /// Filled only from a START/END block, so the value is multi-line text ending with a line
        /// break, or null if the block was never closed.
        /// </summary>
        public string STARTTLR
        {
            get => GetNullableValueFromFLTCodes(FLTCode.STARTTLR);
        }

        /// <summary>
        /// Also read from a START block; null when no STARTDRIFTDOWN line opened one or its END
        /// line never came.
        /// </summary>
        public string STARTDRIFTDOWN
        {
            get => GetNullableValueFromFLTCodes(FLTCode.STARTDRIFTDOWN);
        }

        public string FUELPRICE
        {
            get => GetNullableValueFromFLTCodes(FLTCode.FUELPRICE);
        }

        public string AIRCRAFTPRICE
        {
            get => GetNullableValueFromFLTCodes(FLTCode.AIRCRAFTPRICE);
        }

        public string SHOWMASSBALANCEWARNINGS
        {
            get => GetNullableValueFromFLTCodes(FLTCode.SHOWMASSBALANCEWARNINGS);
        }

        public string DEPFUELPRICE
        {
            get => GetNullableValueFromFLTCodes(FLTCode.DEPFUELPRICE);
        }

        public string DESTFUELPRICE
        {
            get => GetNullableValueFromFLTCodes(FLTCode.DESTFUELPRICE);
        }

        public string ENABLEOPTFL
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ENABLEOPTFL);
        }

        public string OPTFLMAXFL
        {
            get => GetNullableValueFromFLTCodes(FLTCode.OPTFLMAXFL);
        }

        public string OPTFLMINFL
        {
            get => GetNullableValueFromFLTCodes(FLTCode.OPTFLMINFL);
        }


        /// <summary>
        /// Needs the exact mixed-case key "AFTNAddresses". Any ';' after the first stay in the
        /// returned text.
        /// </summary>
        public string AFTNAddresses
        {
            get => GetNullableValueFromFLTCodes(FLTCode.AFTNAddresses);
        }

        public string LOADTYPE
        {
            get => GetNullableValueFromFLTCodes(FLTCode.LOADTYPE);
        }

        public string TAKEOFFMASSLIMIT
        {
            get => GetNullableValueFromFLTCodes(FLTCode.TAKEOFFMASSLIMIT);
        }
        public string LANDINGMASSLIMIT
        {
            get => GetNullableValueFromFLTCodes(FLTCode.LANDINGMASSLIMIT);
        }

        public string FINALFUEL
        {
            get => GetNullableValueFromFLTCodes(FLTCode.FINALFUEL);
        }
        public string FINALMIN
        {
            get => GetNullableValueFromFLTCodes(FLTCode.FINALMIN);
        }
        public string ADDITIONALFUEL
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ADDITIONALFUEL);
        }
        public string ADDFUELMIN
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ADDFUELMIN);
        }
        public string FUEL
        {
            get => GetNullableValueFromFLTCodes(FLTCode.FUEL);
        }
        /// <summary>
        /// Both calculation keys are mixed-case and must match the data exactly.
        /// </summary>
        public string PPSCalculationType
        {
            get => GetNullableValueFromFLTCodes(FLTCode.PPSCalculationType);
        }
        public string PPSCalculationMode
        {
            get => GetNullableValueFromFLTCodes(FLTCode.PPSCalculationMode);
        }
        public string EXTRAFUELUPPERBOUND
        {
            get => GetNullableValueFromFLTCodes(FLTCode.EXTRAFUELUPPERBOUND);
        }
        /// <summary>
        /// Block text like STARTTLR; a second STARTNEXTLEG block in the same data makes
        /// construction throw.
        /// </summary>
        public string STARTNEXTLEG
        {
            get => GetNullableValueFromFLTCodes(FLTCode.STARTNEXTLEG);
        }
        public string USEEURASDEFAULTCURRENCY
        {
            get => GetNullableValueFromFLTCodes(FLTCode.USEEURASDEFAULTCURRENCY);
        }

        public string ARRIVALPOINT
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ARRIVALPOINT);
        }
        public string ARRIVALPOINTALT1
        {
            get => GetNullableValueFromFLTCodes(FLTCode.ARRIVALPOINTALT1);
        }
        public string DEPARTUREPOINT
        {
            get => GetNullableValueFromFLTCodes(FLTCode.DEPARTUREPOINT);
        }
        public string APINFO
        {
            get => GetNullableValueFromFLTCodes(FLTCode.APINFO);
        }
        public string APALT1INFO
        {
            get => GetNullableValueFromFLTCodes(FLTCode.APALT1INFO);
        }
        public string DPINFO
        {
            get => GetNullableValueFromFLTCodes(FLTCode.DPINFO);
        }
        /// <summary>
        /// STARDISTALT1, STARALT1 and STAR begin like START but never with all five letters, so
        /// their lines are parsed as plain key/value pairs.
        /// </summary>
        public string STARDISTALT1
        {
            get => GetNullableValueFromFLTCodes(FLTCode.STARDISTALT1);
        }
        public string STARALT1
        {
            get => GetNullableValueFromFLTCodes(FLTCode.STARALT1);
        }
        public string STAR
        {
            get => GetNullableValueFromFLTCodes(FLTCode.STAR);
        }
        public string SID
        {
            get => GetNullableValueFromFLTCodes(FLTCode.SID);
        }

        private enum ReadState
        {
            Init = 0,
        }
    }
}
