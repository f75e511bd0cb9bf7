/*
 * Parses a MAINLOG text report into a dictionary of values keyed by their @@ codes, and exposes
 * each code as a string property. The constructor runs SortDoubleCodes once. It walks the raw
 * lines and stores each @@START...@@END block as one multi-line value under its start marker. It
 * also stores each single line after the FLIGHT LOG line as a key and value pair. All getters then
 * go through GetNullableValueFromDoubleCodes, which builds the key from the code's name, so the
 * doubleCodes dictionary is the state every member shares. The airport and waypoint lists are
 * rebuilt from the stored blocks on every property read, while the FLT log is built once from the
 * STARTFLT block during construction.
 */
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE;
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.Linq;
using System.Text;

namespace SelnoTix.Domain.ASFlight.Entity.PPSEXE
{
    /// <summary>
    /// The parsed dictionary is filled once, inside the constructor, so every getter reflects the
    /// report as it stood then. The exception is when a caller assigns a different dictionary
    /// through the public doubleCodes setter.
    /// </summary>
    public class MainLog : IMainLog
    {
        #region Constructor
        /// <summary>
        /// Initialise a new Mainlog based on a MAINLOG rawdata report string
        /// </summary>
        /// <param name="rawdata"></param>
        /// <returns></returns>
        public MainLog(string rawdata)
        {
            // Null or empty input fails before any parsing. A string made only of spaces passes
            // this check, matches no marker and yields an empty dictionary, so every getter then
            // returns null.
            if (string.IsNullOrEmpty(rawdata))
            {
                throw new System.ApplicationException("mainlog rawdata string is null or empty");
            }

            // The dictionary has to exist before SortDoubleCodes runs, because that method only
            // adds to it and never creates it.
            doubleCodes = new Dictionary<string, string>();
            // RawData has to be set before SortDoubleCodes, which reads the report text from this
            // property rather than from the parameter.
            RawData = rawdata;

            // This call can throw: an @@END line with no open section is logged and rethrown, and
            // so is a section key that appears twice. Either failure leaves the constructor, so no
            // half-parsed instance is returned.
            SortDoubleCodes();

            // STARTFLT goes through GetNullableValueFromDoubleCodes and can be null when the
            // report has no @@STARTFLT ... @@END section; the FLT log is then built from no text.
            FLTLog startFLTLog = new FLTLog(STARTFLT ?? string.Empty);
            // RawData on the FLT log is overwritten with the unaltered STARTFLT value. It stays
            // null when the section is absent, even though the FLT constructor above received an
            // empty string.
            startFLTLog.RawData = STARTFLT;

            // FLT must be built after SortDoubleCodes, because STARTFLT is a dictionary lookup
            // that would find nothing earlier. It is the only parsed object kept; the lists below
            // are recomputed.
            FLT = startFLTLog;

        }
        #endregion Constructor

        #region Interface Members

        /// <summary>
        /// Each read calls ReadfromSTARTADQMAP again and builds a new list, so a caller that reads
        /// it repeatedly should keep the result. It is null when the report has no STARTADQMAP
        /// block or the block holds no lines.
        /// </summary>
        public List<IAdequateAirport> AdequateAirports
        {
            get
            {
                return ReadfromSTARTADQMAP();
            }
        }

        public Dictionary<string, string> doubleCodes { get; set; }

        /// <summary>
        /// Rebuilt on each read from the STARTETPMAP block. It is null when that block is missing
        /// or empty, and otherwise holds one entry per APT line in report order.
        /// </summary>
        public List<IETOPAirport> ETOPsAirports
        {
            get
            {
                return ReadETOPSAirportsFromETPMAP();
            }
        }

        /// <summary>
        /// Set once in the constructor from the STARTFLT block; the public setter lets a caller
        /// replace it later.
        /// </summary>
        public IFLT FLT { get; set; }

        /// <summary>
        /// Holds the full report exactly as passed to the constructor. SortDoubleCodes reads it
        /// only during construction, so a later change here does not re-parse anything.
        /// </summary>
        public string RawData { get; set; }

        /// <summary>
        /// Rebuilt on each read from the STARTWAYPOINTS block; it is null when the report has no
        /// such block or the block has no lines.
        /// </summary>
        public List<IMainlogWaypoint> Waypoints
        {
            get
            {
                return ReadWaypoints();
            }
        }
        #endregion Interface Members

        /// <summary>
        /// Get a value from the doublecode dictionary
        /// </summary>
        /// <param name="code">Mainlog @@Code</param>
        /// <returns>value of mainlog parameter</returns>
        /// <history>
        /// If the key is missing return null; this is most likely ok - most fields are null in most mainlogs
        /// However, the map is the implicit definition of mainlog 
        /// </history>
        public string GetNullableValueFromDoubleCodes(MainlogDoubleCode code)
        {
            // The key is the enum member's name with @@ in front, so MainlogDoubleCode.FUEL_D
            // looks up "@@FUEL_D". Renaming an enum member therefore changes which report line it
            // reads.
            string key = "@@" + code.ToString();
            // The lookup is exact and case sensitive under the dictionary's default string
            // comparer, so a report line "@@dep EDDF" is not found for DEP.
            if (doubleCodes.Keys.Contains(key))
            {
                return doubleCodes[key];

            }

            // Null means the code never appeared. An empty string means it appeared with no value,
            // as with a section that has no inner lines or a code line with no space after it.
            return null;
        }

        #region Read Methods


        /// <summary>
        /// Read the STARTADQMAP map, and convert it to a list of Adequate airports
        /// </summary>
        /// <returns></returns>
        private List<IAdequateAirport> ReadfromSTARTADQMAP()
        {
            // The block text is the section's lines, each followed by Environment.NewLine, as
            // SortDoubleCodes buffered them.
            string map = STARTADQMAP;
            // An empty section is stored as an empty string, so it returns null here just like a
            // missing section, not an empty list.
            if (string.IsNullOrEmpty(map))
            {
                return null;
            }

            List<IAdequateAirport> adequate = new List<IAdequateAirport>();
            List<string> Points = new List<string>();

            // Splitting on CR and LF as separate characters, with empty entries removed, means a
            // CR LF pair produces no blank line between the two characters.
            string[] lines = map.Split(Environment.NewLine.ToCharArray(), StringSplitOptions.RemoveEmptyEntries);

            //Iterate through the lines
            if (lines != null && lines.Any())
            {
                foreach (var line in lines)
                {
                    //Look for Airports
                    if (line.StartsWith("\"APT\","))
                    {
                        AdequateAirport airport = new AdequateAirport();
                        // The quotes are stripped and the line split on commas, dropping empty
                        // pieces. For example, "APT","EDDF","0600","2200" becomes APT, EDDF, 0600,
                        // 2200 and ICAO is EDDF. An empty field removes a slot and shifts the
                        // later fields left.
                        string[] parameters = line.Replace("\"", "").Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                        // A line with fewer than four fields still adds an airport, but its ICAO
                        // stays unset.
                        if (parameters.Length >= 4)
                        {
                            airport.ICAO = parameters[1];
                        }

                        adequate.Add(airport);
                    }

                    //Look for POINTs
                    if (line.StartsWith("\"POINT\",")) { Points.Add(line); }
                }
            }

            // Airports come back in the order their APT lines appear in the block, and duplicates
            // are kept.
            return adequate;
        }


        /// <summary>
        /// Read the ADEQUATE code as a list of four letter ICAO codes
        /// </summary>
        /// <returns></returns>
        private List<IAdequateAirport> ReadfromICAOadequateAirports()
        {
            List<IAdequateAirport> adequate = new List<IAdequateAirport>();

            // ADEQUATE is a single-line value read from the main area after FLIGHT LOG, holding
            // four-letter codes written back to back.
            string icaoEntry = ADEQUATE;
            if (string.IsNullOrEmpty(icaoEntry))
            {
                // A missing or empty ADEQUATE value gives null, which the ETOPSMAP2 filter treats
                // as no adequate airports at all.
                return null;
            }

            List<string> Points = new List<string>();

            // Trimming removes outer spaces only; the slicing below assumes no separators between
            // codes.
            string contents = icaoEntry.Trim();
            // Four-character slices are taken from index 0 in steps of four while the start index
            // stays below the length minus five. A trimmed value of five characters or fewer
            // therefore gives an empty list.
            for (int i = 0; i < contents.Length - 5; i += 4)
            {
                adequate.Add(new AdequateAirport() { ICAO = contents.Substring(i, 4) });
            }

            return adequate;
        }

        /// <summary>
        /// Reads the ETOPS or ETP airports from the STARTETPMAP commandd in the Mainlog
        /// </summary>
        /// <returns></returns>
        private List<IETOPAirport> ReadETOPSAirportsFromETPMAP()
        {
            // Reads the STARTETPMAP block, stored by SortDoubleCodes with a line break after each
            // line.
            string map = STARTETPMAP;
            if (string.IsNullOrEmpty(map))
            {
                // A missing or empty block gives null, not an empty list.
                return null;
            }

            List<IETOPAirport> etops = new List<IETOPAirport>();
            List<string> Points = new List<string>();

            var adequate = ReadfromICAOadequateAirports();
            // The split is the same as in ReadfromSTARTADQMAP: CR and LF are separate separators
            // and empty pieces are removed.
            string[] lines = map.Split(Environment.NewLine.ToCharArray(), StringSplitOptions.RemoveEmptyEntries);

            //Iterate through the lines
            if (lines != null && lines.Any())
            {
                foreach (var line in lines)
                {
                    //Look for Airports
                    if (line.StartsWith("\"APT\","))
                    {
                        // Field parsing is shared with ReadETOPAirport, so ICAO, Open and Close
                        // follow its four-field rule.
                        etops.Add(ReadETOPAirport(line));
                    }

                    //Look for POINTs
                    if (line.StartsWith("\"POINT\",")) { Points.Add(line); }
                }
            }

            // Entries keep block order, and a repeated APT line yields a repeated airport.
            return etops;
        }
        /// <summary>
        /// Reads the ETOPS or ETP airports from the STARTETOPSMAP2 command in the Mainlog
        /// </summary>
        /// <returns></returns>
        private List<IETOPAirport> ReadETOPSAirportsFromETOPSMAP2()
        {
            // Reads the STARTETOPSMAP2 block rather than STARTETPMAP; the two are separate
            // dictionary keys.
            string map = STARTETOPSMAP2;
            if (string.IsNullOrEmpty(map))
            {
                // A missing or empty block gives null, the same as in the other map readers.
                return null;
            }

            List<IETOPAirport> etops = new List<IETOPAirport>();

            List<string> Points = new List<string>();

            // ADEQUATE is parsed once per call, before the loop, so every line is checked against
            // one list; it may be null.
            var adequate = ReadfromICAOadequateAirports();
            string[] lines = map.Split(Environment.NewLine.ToCharArray(), StringSplitOptions.RemoveEmptyEntries);

            //Iterate through the lines
            if (lines != null && lines.Any())
            {
                foreach (var line in lines)
                {
                    //Look for Airports
                    if (line.StartsWith("\"APT\","))
                    {
                        // The code is taken from fixed positions 7 to 10. In "APT","EDDF",...
                        // index 7 is the E, so the slice is EDDF. A line shorter than eleven
                        // characters throws ArgumentOutOfRangeException, and a code that is not
                        // four characters is read wrongly.
                        string airportICAOCodeETOPSMAP2 = line.Substring(7, 4);
                        // DEP and DEST are dictionary lookups repeated for every APT line. Each
                        // must equal the four-character slice exactly, including case.
                        if (DEP == airportICAOCodeETOPSMAP2)
                        {
                            // The departure and destination checks run before the adequate check,
                            // so they are kept even when ADEQUATE also lists them. For example,
                            // with DEP EDDF and EDDF in ADEQUATE, EDDF is still added.
                            etops.Add(ReadETOPAirport(line));
                        }
                        else if (DEST == airportICAOCodeETOPSMAP2)
                        {
                            etops.Add(ReadETOPAirport(line));
                        }
                        else if (adequate != null && adequate.Find(x => x.ICAO == airportICAOCodeETOPSMAP2) != null)
                        {
                            //If Adequate airport found, no action.
                        }
                        else
                        {
                            // Airports that are neither departure, destination nor adequate are
                            // added. Their ICAO comes from the parsed second field, not from the
                            // fixed-position slice used for the tests.
                            etops.Add(ReadETOPAirport(line));
                        }
                    }

                    //Look for POINTs

                    if (line.StartsWith("\"POINT\",")) { Points.Add(line); }
                }
            }

            return etops;
        }

        /// <summary>
        /// Parses one APT line into an ETOPAirport. For example, "APT","KJFK","0000","2359" gives
        /// ICAO KJFK, Open 0000 and Close 2359. With fewer than four non-empty fields the object is
        /// returned with all three unset.
        /// </summary>
        private ETOPAirport ReadETOPAirport(string line)
        {
            ETOPAirport ETOP = new ETOPAirport();
            // Quotes are removed before splitting, so a comma inside a quoted field also splits.
            // Empty fields are dropped, which shifts Open and Close left.
            string[] parameters = line.Replace("\"", "").Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            if (parameters.Length >= 4)
            {
                ETOP.ICAO = parameters[1];
                ETOP.Open = parameters[2];
                ETOP.Close = parameters[3];
            }

            return ETOP;
        }

        /// <summary>
        /// Read the startwaypoint object and convert it to a list of MainlogWaypoints
        /// </summary>
        /// <returns></returns>
        private List<IMainlogWaypoint> ReadWaypoints()
        {
            // Reads the STARTWAYPOINTS block built by SortDoubleCodes.
            string waypointlist = STARTWAYPOINTS;
            if (string.IsNullOrEmpty(waypointlist))
            {
                // A missing or empty block gives null.
                return null;
            }

            List<IMainlogWaypoint> waypoints = new List<IMainlogWaypoint>();
            // The split is the same as in the map readers, with empty pieces removed.
            string[] lines = waypointlist.Split(Environment.NewLine.ToCharArray(), StringSplitOptions.RemoveEmptyEntries);

            //Iterate through the lines
            if (lines != null && lines.Any())
            {
                foreach (var line in lines)
                {
                }
            }

            return waypoints;
        }
        #endregion Read Methods

        /// <summary>
        /// Takes a rawdata line and extracts the value
        /// </summary>
        /// <param name="input">Line of rawdata, eg @@CODE Value</param>
        /// <returns></returns>
        /// <history>
        /// Splits on single spaces; returns null when the line has no value part.
        /// </history>
        private string ReadValue(string input)
        {
            // Null or empty input returns null, which SortDoubleCodes treats as a code line with
            // no value.
            if (!string.IsNullOrEmpty(input))
            {
                //Have to use new string in the Split...
                string[] chunks = input.Split(new string[] { " " },
                                StringSplitOptions.None);

                // The value is rebuilt piece by piece, so it ends with one trailing space that
                // callers have to trim.
                StringBuilder value = new StringBuilder();
                // A line with no space splits into one chunk and returns null, so "@@AVEWINDLIST"
                // has no value part.
                if (chunks != null && chunks.Count() > 1)
                {
                    // Index 0 is the code and is skipped; every later chunk is appended with a
                    // space. For example, "@@ROUTE N0450F350 DCT" gives "N0450F350 DCT " and
                    // "@@CODE " gives a single space. Two spaces in a row leave an empty chunk,
                    // which becomes an extra space.
                    for (int i = 0; i < chunks.Length; i++)
                    {
                        if (i != 0)
                        {
                            value.Append(chunks[i] + " ");
                        }
                    }

                    // The trailing space is kept here; SortDoubleCodes trims it when it stores the
                    // value.
                    return value.ToString();
                }
            }

            return null;
        }

        /// <summary>
        /// Sort the doublecodes in the rawdata
        /// </summary>
        /// <history>
        /// The lines between the start/end markers (@@STARTXXX and @@ENDXXX) are stored as one value under the start marker.
        /// An @@END marker without a preceding @@START is logged and rethrown.
        /// Other double codes are read after the FLIGHT LOG line inside the MAINLOG.
        /// </history>
        private void SortDoubleCodes()
        {
            // Blank lines are removed here, so they never reach a section buffer and never count
            // as a line of their own. The calculation writes CR LF whatever this system's new line.
            string[] lines = RawData.Split(new[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries);

            // While this is true, every line that is neither a start nor an end marker goes to the
            // buffer. Those lines bypass the MAINLOG state machine below, because that branch
            // comes first in the chain.
            bool IsInDISTableSection = false;
            // The buffer is restarted at each start marker, and its text is stored only when an
            // end marker arrives.
            StringBuilder buffer = new StringBuilder();
            // The start branch sets the key and the end branch uses it. Main-area lines overwrite
            // it for their own entries, which is harmless because a section always sets it again
            // at its next start marker.
            string key = "";

            // Main-area reading moves from Init to MainStart at the MAINLOG tag, then to
            // DoubleCodes at the FLIGHT LOG line, and to MainEnd at the closing tag.
            ReadState markerState = ReadState.Init;

            foreach (var line in lines)
            {

                #region Mapread
                //Add all the lines between start and end blocks so that they can be XML parsed
                if (line.Contains("@@START"))
                {
                    IsInDISTableSection = true;
                    buffer = new StringBuilder();
                    // The key is the whole trimmed marker line, such as "@@STARTFLT". A marker
                    // line carrying extra text after the name is stored under that longer key and
                    // is not found by the getters.
                    key = line.Trim().Replace(Environment.NewLine, "");

                }
                else if (line.Contains("@@END"))
                {
                    try
                    {
                        if (!IsInDISTableSection)
                        {
                            // The key is replaced by the stray end line so that the log message
                            // below names the line that failed.
                            key = line.Trim().Replace(Environment.NewLine, "");
                            throw new Exception("Missing @@START... or wrong name starting with @@END.");
                        }

                        IsInDISTableSection = false;
                        // Dictionary.Add throws ArgumentException if the same start marker closes
                        // a second time. The catch below turns that, like a stray end marker, into
                        // a logged and rethrown failure.
                        doubleCodes.Add(key, buffer.ToString());
                    }
                    catch (Exception e)
                    {
                        // The error is logged as critical with the key before rethrowing, and the
                        // bare throw keeps the original exception and stack trace for the
                        // constructor's caller.
                        ASLogManager.Instance.GetLogger(typeof(MainLog)).CriticalError("MainLog @@Code failed to be added to DoubleCodes: " + key, e);
                        throw;
                    }
                }
                else if (IsInDISTableSection)
                {
                    // Each buffered line gets Environment.NewLine, so a stored block always ends
                    // with a line break. For example, the lines "a" and "b" between markers become
                    // "a", newline, "b", newline, which the readers split again on those
                    // characters.
                    buffer.Append(line + Environment.NewLine);
                }
                #endregion Mapread
                #region Mainread
                else if (line.Contains("<MAINLOG>") && markerState == ReadState.Init)
                {
                    markerState = ReadState.MainStart;
                }
                else if (line.Contains("<\\MAINLOG>"))
                {
                    markerState = ReadState.MainEnd;
                }
                else if (line.Contains("FLIGHT LOG") && markerState == ReadState.MainStart)
                {
                    markerState = ReadState.DoubleCodes;
                }
                else if (markerState == ReadState.DoubleCodes)
                {
                    // ReadValue returns null for a line with no space and otherwise everything
                    // after the first space, with a trailing space added.
                    string value = ReadValue(line);
                    if (string.IsNullOrEmpty(value))
                    {
                        //eg <FLIGHT LOG>
                        key = line.Replace(" ", "").Replace(Environment.NewLine, "").Trim();
                        value = string.Empty;
                    }
                    else
                    {
                        //Get the key and value
                        key = line.Trim().Replace(Environment.NewLine, "");
                        // The trimmed copy is used only to find where the value starts in the
                        // line; the stored value is cleaned separately below.
                        string v = value.Trim().Replace(Environment.NewLine, "");
                        if (v.Length > 0)
                        {
                            // The key is the text before the last occurrence of the value text in
                            // the line. For example, "@@DEP EDDF" gives key "@@DEP" and value
                            // "EDDF".
                            key = line.Substring(0, line.LastIndexOf(v)).Trim();
                            // TrimEnd removes the trailing space ReadValue added but keeps leading
                            // spaces. "@@DEP  EDDF" with two spaces therefore stores " EDDF" under
                            // "@@DEP".
                            value = value.TrimEnd(' ').Replace(Environment.NewLine, "");
                        }
                        else
                        {
                            //Some double codes are a list open ie "AVEWINDLIST" and these need trimming at the end
                            key = line.Trim().Replace(Environment.NewLine, "");
                        }
                    }

                    //Add
                    if (!doubleCodes.Keys.Contains(key))
                    {
                        doubleCodes.Add(key, value);
                    }
                }
                #endregion Mainread
            }
        }

        /// <summary>
        /// SortDoubleCodes moves through Init, MainStart, DoubleCodes and MainEnd while reading the
        /// MAINLOG area.
        /// </summary>
        private enum ReadState
        {
            Init,
            MainStart,
            MainEnd,
            FlightLog,
            DoubleCodes,
            FLT,
            PDF
        }

        //Getters for all the codes


        public string CBFLGHTLOG
        {
            // Every getter from here on looks up "@@" plus its enum member name on each read and
            // returns the stored text unparsed, or null when the code is absent.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.CBFLGHTLOG); }
        }

        public string FLTID
        {
            // Returned exactly as stored, with leading spaces possibly kept and trailing spaces
            // removed.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FLTID); }
        }

        public string UNIQUE
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.UNIQUE); }
        }

        public string USER
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.USER); }
        }

        public string ORIG
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ORIG); }
        }

        public string LOG
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.LOG); }
        }

        public string DEP
        {
            // Also read by the ETOPSMAP2 filter for every APT line; it must equal a four-character
            // slice exactly for the departure airport to be kept.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DEP); }
        }

        public string DEST
        {
            // Used with DEP in the ETOPSMAP2 filter, so the destination airport is kept even when
            // ADEQUATE lists it.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DEST); }
        }

        public string STD
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STD); }
        }

        public string VALID
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.VALID); }
        }

        public string NDEP
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.NDEP); }
        }

        public string NDEST
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.NDEST); }
        }

        public string ALTLIST
        {
            // A single-line value from the main area; the parser does not split it into a list.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ALTLIST); }
        }

        public string NALT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.NALT); }
        }

        public string NFIR
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.NFIR); }
        }

        public string ADEQUATE
        {
            // This is the source for ReadfromICAOadequateAirports, which cuts it into
            // four-character codes with no separators between them.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ADEQUATE); }
        }

        public string CREW
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.CREW); }
        }

        public string MINFL
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.MINFL); }
        }

        public string MAXFL
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.MAXFL); }
        }

        public string EETFIR
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.EETFIR); }
        }

        public string WC
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.WC); }
        }

        public string ACCONFIG
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ACCONFIG); }
        }

        public string WU
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.WU); }
        }

        public string TOT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.TOT); }
        }

        public string PAX
        {
            // Values are text as written in the report; no numeric conversion happens in this
            // class.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.PAX); }
        }

        public string LOAD
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.LOAD); }
        }

        public string TLOAD
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.TLOAD); }
        }

        public string FUEL
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUEL); }
        }

        public string ACTFUEL
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ACTFUEL); }
        }

        public string FUEL_D
        {
            // "@@FUEL_D" is its own key and is not derived from FUEL; each suffixed variant must
            // appear in the report separately.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUEL_D); }
        }

        public string ACTFUEL_D
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ACTFUEL_D); }
        }


        public string FUELBURN_INCR_10_KNOTS
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELBURN_INCR_10_KNOTS); }
        }

        public string FUELBURN_INCR_WEIGHT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELBURN_INCR_WEIGHT); }
        }

        public string INDEX
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.INDEX); }
        }

        public string SPEEDBIAS
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.SPEEDBIAS); }
        }

        public string FUELBIAS
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELBIAS); }
        }

        public string ENGINE
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ENGINE); }
        }

        public string DISTDEST
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DISTDEST); }
        }

        public string DISTALT1
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DISTALT1); }
        }

        public string DISTALT2
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DISTALT2); }
        }

        public string TIMEDEST
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.TIMEDEST); }
        }

        public string TIMEALT1
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.TIMEALT1); }
        }

        public string TIMEALT2
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.TIMEALT2); }
        }

        public string TIMEACT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.TIMEACT); }
        }

        public string FUELDEST
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELDEST); }
        }

        public string FUELDEST_D
        {
            // A suffixed code is looked up under its full name, so "@@FUELDEST_D" and "@@FUELDEST"
            // never interfere.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELDEST_D); }
        }

        public string FUELALT1
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELALT1); }
        }

        public string FUELALT1_D
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELALT1_D); }
        }

        public string FUELALT2
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELALT2); }
        }

        public string FUELALT2_D
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELALT2_D); }
        }

        public string FUELACT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELACT); }
        }

        public string FUELACT_D
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELACT_D); }
        }

        public string ATCDALT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCDALT); }
        }

        public string DISTDALT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DISTDALT); }
        }

        public string FUELDALT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELDALT); }
        }

        public string FUELDALT_D
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELDALT_D); }
        }

        public string TIMEDALT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.TIMEDALT); }
        }

        public string TIMEMINTO
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.TIMEMINTO); }
        }

        public string OVERFLIGHT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.OVERFLIGHT); }
        }

        public string ELW
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ELW); }
        }

        public string MLW
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.MLW); }
        }

        public string ATOW
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATOW); }
        }

        public string ARAMP
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ARAMP); }
        }

        public string MTOW
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.MTOW); }
        }

        public string UNIQUEID
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.UNIQUEID); }
        }

        public string CBGUID
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.CBGUID); }
        }

        public string ROUTEKEY
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ROUTEKEY); }
        }

        public string SCHID
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.SCHID); }
        }

        public string SCHGUID
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.SCHGUID); }
        }

        public string FMSID
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FMSID); }
        }

        public string FMSIDENT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FMSIDENT); }
        }

        public string DESTMIN
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DESTMIN); }
        }

        public string ETOPSMIN
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ETOPSMIN); }
        }

        public string NONETOPSMIN
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.NONETOPSMIN); }
        }

        public string DESTBFL
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DESTBFL); }
        }

        public string DESTBFUEL
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DESTBFUEL); }
        }

        public string DESTBFUEL_D
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DESTBFUEL_D); }
        }

        public string DESTCUSTDIFF
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DESTCUSTDIFF); }
        }

        public string DESTMINFUEL
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DESTMINFUEL); }
        }

        public string DESTMINFUEL_D
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DESTMINFUEL_D); }
        }

        public string DESTGL
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DESTGL); }
        }

        public string DESTACTFUEL
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DESTACTFUEL); }
        }

        public string DESTACTFUEL_D
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DESTACTFUEL_D); }
        }

        public string DESTMAXFUEL
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DESTMAXFUEL); }
        }

        public string DESTMAXFUEL_D
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DESTMAXFUEL_D); }
        }

        public string DESTROUTEID
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DESTROUTEID); }
        }

        public string DESTSTDALT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DESTSTDALT); }
        }

        public string DESTERA
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DESTERA); }
        }

        public string FUELCOMP
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELCOMP); }
        }

        public string FUELCOMP_D
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELCOMP_D); }
        }

        public string TIMECOMP
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.TIMECOMP); }
        }

        public string FUELCONT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELCONT); }
        }

        public string FUELCONT_D
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELCONT_D); }
        }

        public string TIMECONT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.TIMECONT); }
        }

        public string PCTCONT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.PCTCONT); }
        }

        public string FUELMINTO
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELMINTO); }
        }

        public string FUELMINTO_D
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELMINTO_D); }
        }

        public string FUELMIN
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELMIN); }
        }

        public string FUELMIN_D
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELMIN_D); }
        }

        public string TIMEMIN
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.TIMEMIN); }
        }

        public string FUELTAXI
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELTAXI); }
        }

        public string FUELTAXI_D
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELTAXI_D); }
        }

        public string TIMETAXI
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.TIMETAXI); }
        }

        public string FUELEXTRA
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELEXTRA); }
        }

        public string FUELEXTRA_D
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELEXTRA_D); }
        }

        public string TIMEEXTRA
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.TIMEEXTRA); }
        }

        public string FUELLDG
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELLDG); }
        }

        public string FUELLDG_D
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELLDG_D); }
        }

        public string FUELHOLD
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELHOLD); }
        }

        public string FUELHOLD_D
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELHOLD_D); }
        }
        public string FINALRESERVE
        {
            // Returns an empty string when the report line holds only the code with no space after
            // it.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FINALRESERVE); }
        }

        public string FINALRESERVE_D
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FINALRESERVE_D); }
        }

        public string TIMEFINAL
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.TIMEFINAL); }
        }

        public string TIMEHOLD
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.TIMEHOLD); }
        }

        public string MINPOSSIBLEACTFUEL_D
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.MINPOSSIBLEACTFUEL_D); }
        }

        public string MINPOSSIBLETRIPFUEL_D
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.MINPOSSIBLETRIPFUEL_D); }
        }

        public string ZFM
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ZFM); }
        }

        public string GCD
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.GCD); }
        }

        public string CALVELIA
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.CALVELIA); }
        }

        public string GL
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.GL); }
        }

        public string STA
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STA); }
        }

        public string DISP
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DISP); }
        }

        public string SID
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.SID); }
        }

        public string STAR
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STAR); }
        }

        public string AFTNADDR
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.AFTNADDR); }
        }

        public string AUTO
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.AUTO); }
        }

        public string WINCARGO
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.WINCARGO); }
        }

        public string FUEL_TAKEOFF
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUEL_TAKEOFF); }
        }

        public string FUEL_LANDING
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUEL_LANDING); }
        }

        public string MAILRECIPIENTS
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.MAILRECIPIENTS); }
        }

        public string MAILSUBJECT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.MAILSUBJECT); }
        }

        public string MAILBODY
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.MAILBODY); }
        }

        public string DOW
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DOW); }
        }

        public string TOCISADEV
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.TOCISADEV); }
        }

        public string FUELPL
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELPL); }
        }

        public string TESTONLY
        {
            // An empty string here means the code line appeared with no value, while null means it
            // did not appear at all.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.TESTONLY); }
        } 

        public string DEPFREQ
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DEPFREQ); }
        }

        public string DESTFREQ
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DESTFREQ); }
        }

        public string ALTFREQ
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ALTFREQ); }
        }

        public string ALT2FREQ
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ALT2FREQ); }
        }

        public string DEPFREQ2
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DEPFREQ2); }
        }

        public string DESTFREQ2
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DESTFREQ2); }
        }

        public string ALTFREQ2
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ALTFREQ2); }
        }

        public string ALT2FREQ2
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ALT2FREQ2); }
        }

        public string DEPINFO
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DEPINFO); }
        }

        public string DESTINFO
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DESTINFO); }
        }

        public string ALTINFO
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ALTINFO); }
        }

        public string ALT2INFO
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ALT2INFO); }
        }

        public string DEPINFO2
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DEPINFO2); }
        }

        public string DESTINFO2
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DESTINFO2); }
        }

        public string ALTINFO2
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ALTINFO2); }
        }

        public string ALT2INFO2
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ALT2INFO2); }
        }

        public string ISA
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ISA); }
        }

        public string TEMPTOPOFCLIMB
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.TEMPTOPOFCLIMB); }
        }

        public string AVERAGEWIND
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.AVERAGEWIND); }
        }

        public string FMS
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FMS); }
        }

        public string FUD
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUD); }
        }

        public string MFCI
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.MFCI); }
        }

        public string DMI
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DMI); }
        }

        public string ODMI
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ODMI); }
        }

        public string CALLSIGN
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.CALLSIGN); }
        }

        public string FUELALTDEF
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELALTDEF); }
        }

        public string FUELCONTDEF
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELCONTDEF); }
        }

        public string CLIMB
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.CLIMB); }
        }

        public string DESCENTWIND
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DESCENTWIND); }
        }

        public string DESCENT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DESCENT); }
        }

        public string TAS
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.TAS); }
        }

        public string LOGNR
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.LOGNR); }
        }

        public string MAGCURSALT1
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.MAGCURSALT1); }
        }

        public string MAGCURSALT2
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.MAGCURSALT2); }
        }

        public string DISTALT0
        {
            // "@@DISTALT0" is a key separate from "@@DISTALT" further down; neither falls back to
            // the other.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DISTALT0); }
        }

        public string DIATALT2
        {
            // Looks up "@@DIATALT2" exactly as written, which is a different key from
            // "@@DISTALT2".
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DIATALT2); }
        }

        public string ACFT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ACFT); }
        }

        public string ACVER
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ACVER); }
        }

        public string ATCA1
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCA1); }
        }

        public string ATCA2
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCA2); }
        }

        public string BOW
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.BOW); }
        }

        public string BOA
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.BOA); }
        }

        public string DISTNM
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DISTNM); }
        }

        public string GCC
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.GCC); }
        }

        public string DISTGC
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DISTGC); }
        }

        public string DISTRATIO
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DISTRATIO); }
        }

        public string DLAT0
        {
            // Each numbered DLAT and DLON getter reads its own key; the unnumbered DLAT and DLON
            // further down are separate again.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DLAT0); }
        }

        public string DLON0
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DLON0); }
        }

        public string DLAT1
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DLAT1); }
        }

        public string DLON1
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DLON1); }
        }

        public string DLAT2
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DLAT2); }
        }

        public string DLON2
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DLON2); }
        }

        public string DLAT3
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DLAT3); }
        }

        public string DLON3
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DLON3); }
        }

        public string DLAT4
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DLAT4); }
        }

        public string DLON4
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DLON4); }
        }

        public string DLAT5
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DLAT5); }
        }

        public string DLON5
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DLON5); }
        }

        public string DLAT6
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DLAT6); }
        }

        public string DLON6
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DLON6); }
        }

        public string RUNWAYLENTH0
        {
            // The key is spelled "@@RUNWAYLENTH0" as in the enum, so a report that spells it
            // differently yields null.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.RUNWAYLENTH0); }
        }

        public string RUNWAYLENTH1
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.RUNWAYLENTH1); }
        }

        public string RUNWAYLENTH2
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.RUNWAYLENTH2); }
        }

        public string RUNWAYLENTH3
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.RUNWAYLENTH3); }
        }

        public string RUNWAYLENTH4
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.RUNWAYLENTH4); }
        }

        public string RUNWAYLENTH5
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.RUNWAYLENTH5); }
        }

        public string RUNWAYLENTH6
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.RUNWAYLENTH6); }
        }

        public string ACFTTAIL
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ACFTTAIL); }
        }

        public string RMK18
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.RMK18); }
        }

        public string ROUTE
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ROUTE); }
        }

        public string ROUTN
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ROUTN); }
        }

        public string ROUTV
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ROUTV); }
        }

        public string AIRPORTELEVATION0
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.AIRPORTELEVATION0); }
        }

        public string AIRPORTELEVATION1
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.AIRPORTELEVATION1); }
        }

        public string AIRPORTELEVATION2
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.AIRPORTELEVATION2); }
        }

        public string AIRPORTELEVATION3
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.AIRPORTELEVATION3); }
        }

        public string AIRPORTELEVATION4
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.AIRPORTELEVATION4); }
        }

        public string AIRPORTELEVATION5
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.AIRPORTELEVATION5); }
        }

        public string AIRPORTELEVATION6
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.AIRPORTELEVATION6); }
        }

        public string IA0
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.IA0); }
        }

        public string IA1
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.IA1); }
        }

        public string IA2
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.IA2); }
        }

        public string IA3
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.IA3); }
        }

        public string IA4
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.IA4); }
        }

        public string IA5
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.IA5); }
        }

        public string IA6
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.IA6); }
        }

        public string MAXZEROFUELMASS
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.MAXZEROFUELMASS); }
        }

        public string MAXLANDINGMASS
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.MAXLANDINGMASS); }
        }

        public string NAME0
        {
            // Numbered NAME codes are independent keys; a missing one returns null without
            // affecting the others.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.NAME0); }
        }

        public string NAME1
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.NAME1); }
        }

        public string NAME2
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.NAME2); }
        }

        public string NAME3
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.NAME3); }
        }

        public string NAME4
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.NAME4); }
        }

        public string NAME5
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.NAME5); }
        }

        public string NAME6
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.NAME6); }
        }

        public string CLIMBPROFILE
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.CLIMBPROFILE); }
        }

        public string CRUISEPROFILE
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.CRUISEPROFILE); }
        }

        public string DESCENTPROFILE
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DESCENTPROFILE); }
        }

        public string HOLDINGPROFILE
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.HOLDINGPROFILE); }
        }

        public string MXSH
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.MXSH); }
        }

        public string CLIMBFUEL
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.CLIMBFUEL); }
        }

        public string CRUISEFUEL
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.CRUISEFUEL); }
        }

        public string CLIMBFUEL_D
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.CLIMBFUEL_D); }
        }

        public string CRUISEFUEL_D
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.CRUISEFUEL_D); }
        }

        public string DESCENTFUEL
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DESCENTFUEL); }
        }

        public string FUELPOLICY
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELPOLICY); }
        }

        public string NAVVERSION
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.NAVVERSION); }
        }

        public string STEPCLIMBPROFILE
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STEPCLIMBPROFILE); }
        }

        public string PCTFD
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.PCTFD); }
        }

        public string MRAMP
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.MRAMP); }
        }

        public string UNDER
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.UNDER); }
        }

        public string UT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.UT); }
        }

        public string ERA
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ERA); }
        }

        public string FUELRCFALT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELRCFALT); }
        }

        public string FUELRCFDEST
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELRCFDEST); }
        }

        public string FUELRCFHOLD
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELRCFHOLD); }
        }

        public string FUELRCFCONT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELRCFCONT); }
        }

        public string FUELRCF
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELRCF); }
        }

        public string FUELRCFEXTRA
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.FUELRCFEXTRA); }
        }

        public string ISRCFFLIGHT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ISRCFFLIGHT); }
        }

        public string RCFAPT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.RCFAPT); }
        }

        public string RCFALT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.RCFALT); }
        }

        public string RCFWAYP
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.RCFWAYP); }
        }

        public string ADDFUEL
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ADDFUEL); }
        }

        public string ADDFUELMIN
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ADDFUELMIN); }
        }

        public string RCFATC
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.RCFATC); }
        }

        public string ATCID
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCID); }
        }

        public string ATCRULE
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCRULE); }
        }

        public string ATCTYPE
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCTYPE); }
        }

        public string ATCTOA
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCTOA); }
        }

        public string ATCWAKE
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCWAKE); }
        }

        public string ATCEQUI
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCEQUI); }
        }

        public string ATCSSR
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCSSR); }
        }

        public string ATCDEP
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCDEP); }
        }

        public string ATCTIME
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCTIME); }
        }

        public string ATCSPEED
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCSPEED); }
        }

        public string ATCFL
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCFL); }
        }

        public string ATCDEST
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCDEST); }
        }

        public string ATCEET
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCEET); }
        }

        public string ATCALT1
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCALT1); }
        }

        public string ATCALT2
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCALT2); }
        }

        public string ATCENDU
        {
            // "@@ATCENDU" contains no @@END, so SortDoubleCodes reads it as a normal code rather
            // than as a section end.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCENDU); }
        }

        public string ATCPERS
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCPERS); }
        }

        public string ATCRADI
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCRADI); }
        }

        public string ATCSURV
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCSURV); }
        }

        public string ATCJACK
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCJACK); }
        }

        public string ATCDING
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCDING); }
        }

        public string ACFTREGNUMBER
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ACFTREGNUMBER); }
        }

        public string ATOVER
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATOVER); }
        }

        public string ATCEET2
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCEET2); }
        }

        public string ATCCAP
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCCAP); }
        }

        public string ATCCOLO
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCCOLO); }
        }

        public string ATCACCO
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCACCO); }
        }

        public string ATCREM
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCREM); }
        }
        public string ATCPIC
        {
            // A main-area code is read only if its line comes after FLIGHT LOG and before the
            // closing MAINLOG tag.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCPIC); }
        }
        #region StartCodes

        public string STARTROUTE
        {
            // Start codes return the whole section block, with each inner line followed by
            // Environment.NewLine. They are keyed by the trimmed marker line, so a value written
            // on the marker line itself is part of the key.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTROUTE); }
        }

        public string STARTINFO
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTINFO); }
        }

        public string STARTOPTFL
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTOPTFL); }
        }

        public string STARTFIROUT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTFIROUT); }
        }

        public string STARTWAYPOINTS
        {
            // ReadWaypoints splits this block into lines on each read.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTWAYPOINTS); }
        }

        public string STARTALT1WAYPOINTS
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTALT1WAYPOINTS); }
        }

        public string STARTALT2WAYPOINTS
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTALT2WAYPOINTS); }
        }

        public string STARTRCFHEAD
        {
            // An empty section returns an empty string here, since the dictionary stores the empty
            // buffer.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTRCFHEAD); }
        }

        public string STARTALTLIST
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTALTLIST); }
        }

        public string STARTNEXTLEG
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTNEXTLEG); }
        }

        public string STARTROUTEANAL
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTROUTEANAL); }
        }

        public string STARTMELLIST
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTMELLIST); }
        }
        public string STARTWINERRORWARNING
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTWINERRORWARNING); }
        }

        public string STARTFLT
        {
            // Read once in the constructor to build FLT; if the report repeats this section, the
            // constructor throws before it gets here.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTFLT); }
        }

        public string STARTETOPSMAP
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTETOPSMAP); }
        }

        public string STARTETOPSMAP2
        {
            // Read only by the ETOPSMAP2 reader, which filters airports against DEP, DEST and
            // ADEQUATE.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTETOPSMAP2); }
        }

        public string STARTETPMAP
        {
            // Source of the ETOPsAirports property, where every APT line becomes an airport
            // without filtering.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTETPMAP); }
        }


        public string STARTADQMAP
        {
            // Source of AdequateAirports, where each APT line yields one airport with only ICAO
            // set.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTADQMAP); }
        }

        public string STARTFREETEXT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTFREETEXT); }
        }

        public string STARTPDF
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTPDF); }
        }

        public string STARTTOPTEXT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTTOPTEXT); }
        }

        public string STARTNAVTEXT
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTNAVTEXT); }
        }

        public string STARTENDTEXT
        {
            // Its marker "@@STARTENDTEXT" contains @@START, which is tested first, so it opens a
            // section rather than closing one.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTENDTEXT); }
        }

        #endregion StartCodes
        #region additional vars
        public string DISTALT
        {
            // "@@DISTALT" is a key of its own, not a combination of the numbered DISTALT values.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DISTALT); }
        }

        public string DLAT
        {
            // Separate from DLAT0 to DLAT6; the lookup never falls back from one to another.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DLAT); }
        }


        public string DLON
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.DLON); }
        }





        public string RUNWAYLENTH
        {
            // Looks up "@@RUNWAYLENTH" without a number, spelled as in the enum.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.RUNWAYLENTH); }
        }



        public string AIRPORTELEVATION
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.AIRPORTELEVATION); }
        }

        public string ATCR
        {
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCR); }
        }


        public string ATCCOVER
        {
            // ATCCOVER and ATCR are read like every other code: an exact key with "@@" in front of
            // the enum name.
            get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.ATCCOVER); }
        }
        #endregion additional vars
        public string STARTFLIGHTSUM
        { get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTFLIGHTSUM); } }

        public string STARTALT1WAYPOINTSNEW
        { get { return GetNullableValueFromDoubleCodes(MainlogDoubleCode.STARTALT1WAYPOINTSNEW); } }
    }
}
