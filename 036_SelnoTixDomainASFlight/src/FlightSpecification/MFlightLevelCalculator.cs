/*
 * Picks cruising flight levels for a flight specification and checks them against aircraft limits,
 * route annex limits, direction-based even/odd rules and climb/descent performance.
 * GetInitialFlightlevel starts with an estimate from the distance between the airports. It caps
 * that estimate by the aircraft type maximum, a RAD annex limit, alternate performance and any MEL
 * maximum. It then snaps the result down onto a cruise table chosen from the departure FIR and the
 * aircraft equipment. The cruise tables sit in a static dictionary built once by the static
 * constructor, and the legal-level helpers move through each table by index, so index parity
 * decides even versus odd levels. Performance checks compare climb plus descent distance with
 * route distance and step the level down in tens until it fits.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASInterfaces.Entity_Interfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASNAV;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Primitives.Angles;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Pressure;
using ConfigurationUtilities;

namespace SelnoTix.Domain.ASFlight.FlightSpecification {
    /// <summary>
    /// All members except MaximumFlightLevel are static, so the cruise tables and level lists are
    /// shared by every caller in the process.
    /// </summary>
    public class MFlightLevelCalculator {
        #region Fields and Properties
        /// <summary>
        /// Backing value for MaximumFlightLevel; it stays null until assigned, and while it is null
        /// the getter throws.
        /// </summary>
        private ASFlightLevel m_MaxFlightLevel;
        /// <summary>
        /// These public mutable lists start empty and are filled by MakeFLLists. Each getter below
        /// refills its list whenever it finds it empty, so a list that is cleared is rebuilt on the
        /// next access.
        /// </summary>
        public static List<int> _FLList = new List<int>();
        public static List<int> _FLListMNPS = new List<int>();
        public static List<int> _FLListNONRVSM = new List<int>();
        public static List<int> _FLListNONRADIO = new List<int>();
        public static List<int> _FLListUK = new List<int>();
        public static List<int> _FLListUU = new List<int>();
        public static List<int> _FLListZZ = new List<int>();
        public static List<int> _FLListVFR = new List<int>();

        /// <summary>
        /// Lowest level GetHighestValidFlightLevel returns on its normal path, and the fifth entry
        /// of FLList, FLListMNPS, FLListNONRVSM, FLListNONRADIO and FLListUK.
        /// </summary>
        public const int LOWESTVALIDFLIGHTLEVELALTN = 50;
        private static ASLog m_log;
        /// <summary>
        /// Holds one ascending cruise table per CruiseTableType. The legal-level helpers read it by
        /// index, and odd indices hold the levels chosen when an even level is wanted.
        /// </summary>
        private static Dictionary<CruiseTableType, List<int>> m_flightLevelData;
        /// <summary>
        /// Guards MakeFLLists so that concurrent first accesses fill each list only once.
        /// </summary>
        private static object FLLock;
        /// <summary>
        /// Serialises all calls of IsFlightlevelHigherThanMax across threads.
        /// </summary>
        private static readonly object IsFlightlevelHigherThanMaxLock;

        /// <summary>
        /// Runs before any static member is used, so m_flightLevelData and both locks exist before
        /// the helpers or MakeFLLists touch them; the static list fields are already empty lists by
        /// then.
        /// </summary>
        static MFlightLevelCalculator() {
	        m_log = ASLogManager.Instance.GetLogger(typeof(ASLogManager));
	        FLLock = new Object();
	        IsFlightlevelHigherThanMaxLock = new object();
	        InitFlightLevelData();
        }

        public ASFlightLevel MaximumFlightLevel {
            get {
                // Reading this before a value is assigned raises an ASFlightException of critical
                // severity that wraps an ArgumentNullException.
                if (m_MaxFlightLevel == null) {
                    throw new ASFlightException(new ArgumentNullException(), SeverityLevel.Critical);
                }

                return m_MaxFlightLevel;
            }
            set { m_MaxFlightLevel = value; }
        }

        public static List<int> FLList {
            get {
                // Count is checked here without the lock, and MakeFLLists checks it again inside
                // the lock, so a race only costs a redundant call. One call fills every empty list
                // at once, not only this one.
                if (_FLList.Count == 0) {
                    MakeFLLists();
                }
                return _FLList;
            }
        }

        public static List<int> FLListMNPS {
            get {
                if (_FLListMNPS.Count == 0) {
                    MakeFLLists();
                }
                return _FLListMNPS;
            }
        }

        public static List<int> FLListNONRVSM 
        {
            get {
                if (_FLListNONRVSM.Count == 0) {
                    MakeFLLists();
                }
                return _FLListNONRVSM;
            }
        }

        public static List<int> FLListNONRADIO {
            get {
                if (_FLListNONRADIO.Count == 0) {
                    MakeFLLists();
                }
                return _FLListNONRADIO;
            }
        }


        public static List<int> FLListUK {
            get {
                if (_FLListUK.Count == 0) {
                    MakeFLLists();
                }
                return _FLListUK;
            }
        }

        public static List<int> FLListUU {
            get {
                if (_FLListUU.Count == 0) {
                    MakeFLLists();
                }
                return _FLListUU;
            }
        }

        public static List<int> FLListZZ {
            get {
                if (_FLListZZ.Count == 0) {
                    MakeFLLists();
                }
                return _FLListZZ;
            }
        }

        public static List<int> FLListVFR {
            get {
                if (_FLListVFR.Count == 0) {
                    MakeFLLists();
                }
                return _FLListVFR;
            }
        }

        #endregion


        /// <summary>
        /// Keeps the requested level unless it exceeds the aircraft type maximum or, failing that,
        /// the MEL maximum; in either case a fresh initial level is computed. If the spec,
        /// aircraft, an airport or a position is missing, the request comes back unchanged.
        /// </summary>
        public static int CalculateFlightLevel(EFlightSpecification flightSpec,IAirport dep , IAirport dest, int flightLevel)
        {
            int FlightLevelInFeet = flightLevel;

            if (flightSpec != null && flightSpec.Aircraft != null && dep != null && dep.Position != null && dest != null && dest.Position != null)
            {
                // Type.MaxFlightLevel is read without a null check, so the aircraft must have a
                // type that carries a maximum.
                if (flightLevel > flightSpec.Aircraft.Type.MaxFlightLevel.Level)
                {
                    FlightLevelInFeet = GetInitialFlightlevel(flightSpec, dep, dest);
                }
                else if (flightSpec.MelSpecification != null && flightSpec.MelSpecification.MaxFlightLevel != null)
                {
                    // The MEL check runs only when the type maximum was not exceeded. A request
                    // above both limits goes through the first branch alone, whose recomputation
                    // applies the MEL cap itself.
                    if (flightLevel > flightSpec.MelSpecification.MaxFlightLevel.Value.Value)
                    {
                        FlightLevelInFeet = GetInitialFlightlevel(flightSpec, dep, dest);
                    }
                }
            }

            return FlightLevelInFeet;
        }

        // Initial Flightlevel
        public static int GetInitialFlightlevel(EFlightSpecification flightSpec, IAirport dep, IAirport dest, bool isAlternateFlightLevel  = false) {
	        // The -1 is never returned: missing spec, aircraft or airports throw
	        // ArgumentNullException from the else branch instead.
	        int flightLevel = -1;

	        if (flightSpec != null && flightSpec.Aircraft != null && dep != null && dest != null) {
		        ASFlightLevel MaxFL = flightSpec.Aircraft.Type.MaxFlightLevel;

		        // Both airports are projected to 2D sphere positions so that the angle between
		        // them gives the course from north. The even/odd choice later corrects this course
		        // by the departure magnetic variation.
		        ASPoint depPoint = new ASPoint(new ASPoint(dep.Position).SpherePos2D);
                ASPoint destPoint = new ASPoint(new ASPoint(dest.Position).SpherePos2D);
		        double GCcourse = depPoint.CalculateAngle(destPoint).GetAngleValue(AngleSystemType.North);
		        double ADEPvar = dep.MagneticVariation;

		        double Flightlevelndex = 0;
		        // Alternates use the larger factor 1.8 instead of 1.5, which gives a higher first
		        // estimate for the same distance.
		        if (isAlternateFlightLevel) {
			        Flightlevelndex = 1.8;
		        }
		        else {
			        Flightlevelndex = 1.5;
		        }


		        // The estimate is truncated to an int. A distance of 200 gives (200 + 25) * 1.5 =
		        // 337.5, so 337, or 405 with the alternate factor, before any cap is applied.
		        flightLevel = (int)(((dep.Position.CalcDistanceTo(dest.Position, false) + 25) * Flightlevelndex)); // Calculate initial flighlevel
		        // Cap at the aircraft type maximum; for example, 405 against a maximum of 370
		        // becomes 370.
		        if (flightLevel > MaxFL.Level) {
			        flightLevel = MaxFL.Level;
		        }

                //FL Annex
		        IRADFLLimit limitFL = GetRADFlightLevelLimit(flightSpec.DepartureTime, dep, dep.FIR, dest, dest.FIR);
		        if (dep == flightSpec.DepartureAirport && dest == flightSpec.DestinationAirport) {
			        flightSpec.RADFlightLevelLimit = limitFL;

			        if (flightSpec.RADFlightLevelLimit != null && flightSpec.RADFlightLevelLimit.Flightlevel.Level < flightLevel) {
				        flightLevel = flightSpec.RADFlightLevelLimit.Flightlevel.Level;
			        }
		        }

		        // For the destination-to-ALT1 leg, the distance estimate is discarded. It is
		        // replaced by the highest level whose climb plus descent fits the ALT1 route
		        // distance, searched down from the type maximum with the landing mass and without
		        // default SID/STAR lengths.
		        if (dep == flightSpec.DestinationAirport && dest == flightSpec.ALT1) {
			        var distance = GetRouteDistance(flightSpec, flightSpec.ALT1Route, false);
			        flightLevel = GetHighestValidFlightLevel(flightSpec.Aircraft, MaxFL.Level, distance, GetLandingMass(flightSpec), false);

			        flightSpec.Alt1RADFlightLevelLimit = limitFL;

			        if (flightSpec.Alt1RADFlightLevelLimit != null && flightSpec.Alt1RADFlightLevelLimit.Flightlevel.Level < flightLevel) {
				        flightLevel = flightSpec.Alt1RADFlightLevelLimit.Flightlevel.Level;
			        }
		        }

		        // This branch mirrors the ALT1 branch for ALT2. If ALT1 and ALT2 are the same
		        // airport, both branches run and the ALT2 result is kept.
		        if (dep == flightSpec.DestinationAirport && dest == flightSpec.ALT2) {
			        var distance = GetRouteDistance(flightSpec, flightSpec.ALT2Route, false);
			        flightLevel = GetHighestValidFlightLevel(flightSpec.Aircraft, MaxFL.Level, distance, GetLandingMass(flightSpec), false);
			        
			        flightSpec.Alt2RADFlightLevelLimit = limitFL;

			        if (flightSpec.Alt2RADFlightLevelLimit != null && flightSpec.Alt2RADFlightLevelLimit.Flightlevel.Level < flightLevel) {
				        flightLevel = flightSpec.Alt2RADFlightLevelLimit.Flightlevel.Level;
			        }
		        }

		        //If MEL has invalid max FL set flightlevel to mels max flightlevel and set MaxFlightLevelAdjusted;
		        if (flightSpec.MelSpecification != null && flightSpec.MelSpecification.MaxFlightLevel != null) {
			        // The MEL cap comes after the RAD caps, and the table snap below only moves
			        // down, so the returned level never exceeds the MEL maximum. The flag tells
			        // callers that the level was lowered.
			        if (flightLevel > flightSpec.MelSpecification.MaxFlightLevel.Value.Value) {
				        flightLevel = flightSpec.MelSpecification.MaxFlightLevel.Value.Value;
				        flightSpec.MelSpecification.MaxFlightLevelAdjusted = true;
			        }
		        }

		        // An empty FIR makes UseEvenFlightLevel fall through to its default rule. The
		        // cruise table call below still receives the raw null FIR, which selects the RVSM
		        // table.
		        string depFIR = "";
		        if (dep.FIR != null) {
			        depFIR = dep.FIR;
		        }
		        else {
                    m_log.WarningFormat("Airport {0} has no associated FIR, even/odd calculation may be incorrect", dep.Identifier);
		        }

		        bool useEvenFlightLevel = UseEvenFlightLevel(GCcourse, ADEPvar, depFIR);
		        // Snaps down to the nearest table level of the required parity; for example, 337
		        // in the RVSM table gives 330 for odd and 320 for even.
		        return getLowerOrEqualLegalFlightLevel(GetCruiseTable(flightSpec.Aircraft, dep.FIR, dep.Position), flightLevel, useEvenFlightLevel);
	        }
	        else {
		        throw new ArgumentNullException();
	        }
        }

        /// <summary>
        /// Uses the last calculated landing mass when it is present and above zero pounds;
        /// otherwise it falls back to the landing mass limit.
        /// </summary>
        private static ASMass GetLandingMass(EFlightSpecification flightSpec) {
	        ASMass landingMass = flightSpec.LandingMassLimit;
	        ASMass lastCalculatedLandingMass = flightSpec.LastCalculatedLandingMass;
	        if (lastCalculatedLandingMass != null && lastCalculatedLandingMass > ASMass.Create<Pound>(0)) {
		        landingMass = lastCalculatedLandingMass;
	        }

	        return landingMass;
        }

        /// <summary>
        /// Returns null when any airport or FIR argument is null or when no annex entry matches;
        /// the entries come from the navigation data valid at the departure time.
        /// </summary>
        public static IRADFLLimit GetRADFlightLevelLimit(DateTime departureTime, IAirport departureAirport, string departureFIR, IAirport destinationAirport, string destinationFIR) {
            IRADFLLimit flightLvLimit = null;
            if (departureAirport == null || departureFIR == null || destinationAirport == null || destinationFIR == null) {
                return flightLvLimit;
            }

            // Airport identifiers may match by prefix through IsAnyMatch, while FIR strings must
            // match a whole slash-delimited entry. If entries with FL 330 and 290 both match, the
            // 290 entry is returned.
            string adep = departureAirport.Identifier;
            string dest = destinationAirport.Identifier;

            // Departure and destination each match by exact code, by one- or two-letter prefix, by
            // FIR, or by the wildcard "ALL". Of all matching entries, the first by FL is taken.
            // The ordering is on the numeric FL value, with unparseable text counted as 0.
            var limit = SelnoTix.Domain.ASRoute.NavigationDataManagerAccessor
                .Instance(departureTime, true).Repository.RADFLLimitElements
                .Where(
                    flLimit => IsAnyMatch(flLimit.Dep, adep) || IsMatch(flLimit.Dep, departureFIR) || IsMatch(flLimit.Dep, "ALL"))
                .Where(flLimit => IsAnyMatch(flLimit.Dest, dest) || IsMatch(flLimit.Dest, destinationFIR) || IsMatch(flLimit.Dest, "ALL"))
                .AsEnumerable()
                .OrderBy(fllimit => ParseFLValue(fllimit.FL))
                .FirstOrDefault();

            // The limit is converted to the domain limit type so that callers get the level as an
            // ASFeetFlightLevel rather than as text.
            if (limit != null) {
                flightLvLimit = ConvertFLLimit(limit);
            }

            return flightLvLimit;
        }

        #region private helper functions
        /// <summary>
        /// Serves only as the sort key, so an entry whose FL text cannot be parsed sorts ahead of
        /// every positive level.
        /// </summary>
        private static int ParseFLValue(string fl) {
            int value;
            return int.TryParse(fl, out value) ? value : 0;
        }

        /// <summary>
        /// Copies the annex, departure list, destination list and text across. An FL that fails to
        /// parse becomes level 0, which matches the ordering used by the query.
        /// </summary>
        private static IRADFLLimit ConvertFLLimit(SelnoTix.NavigationDatabase.Entity.ERADFLLimit radFLLimit) {
            IRADFLLimit flightLvLimit = null;
            if (radFLLimit == null) {
                return null;
            }

            flightLvLimit = new SelnoTix.Domain.ASNAV.ERADFLLimit { Annex = radFLLimit.Annex, DepList = radFLLimit.Dep, DestList = radFLLimit.Dest, Description = radFLLimit.Text };

            int temp;
            if (int.TryParse(radFLLimit.FL, out temp)) {
                flightLvLimit.Flightlevel = new ASFeetFlightLevel(temp);
            }
            else {
                flightLvLimit.Flightlevel = new ASFeetFlightLevel(0);
            }

            return flightLvLimit;
        }

        /// <summary>
        /// Matches when the slash-delimited list contains the code's first letter, its first two
        /// letters or the whole code; code EDDF matches /E/, /ED/ or /EDDF/. The code needs at
        /// least two characters for Substring.
        /// </summary>
        private static bool IsAnyMatch(string icaoList, string icaoCode) {
            return icaoList.IndexOf(string.Format("/{0}/", icaoCode.Substring(0, 1)), StringComparison.Ordinal) >= 0 || 
                    icaoList.IndexOf(string.Format("/{0}/", icaoCode.Substring(0, 2)), StringComparison.Ordinal) >= 0 || 
                    IsMatch(icaoList, icaoCode);
        }

        /// <summary>
        /// An ordinal substring search for the code wrapped in slashes, so the list must delimit
        /// every entry on both sides; this is also how the /ALL/ wildcard is found.
        /// </summary>
        private static bool IsMatch(string icaoList, string icaoCode) {
            return icaoList.IndexOf(string.Format("/{0}/", icaoCode), StringComparison.Ordinal) >= 0;
        }

        /// <summary>
        /// Mirrors getLowerOrEqualLegalFlightLevel but moves up. It takes the smallest table level
        /// at or above the request, or the table's top level when none is, and steps one index up
        /// when the parity is wrong. Requests of 0, or below the first table level, return 0.
        /// </summary>
        private static int getHigherOrEqualLegalFlightLevelUp(CruiseTableType cruiseTable, int maxFlightLevel, bool useEvenFlightLevel) {
            if (maxFlightLevel == 0) {
                return 0;
            }

            if (m_flightLevelData[cruiseTable].First() > maxFlightLevel) {
                return 0;
            }

            int legalMaxFlightLevel = m_flightLevelData[cruiseTable].Where(flightLevel => flightLevel >= maxFlightLevel).OrderBy(flightLevel => flightLevel).DefaultIfEmpty(m_flightLevelData[cruiseTable].Last()).First();
            int indexOfLegalMaxFlightlevelt = m_flightLevelData[cruiseTable].IndexOf(legalMaxFlightLevel);

            // Parity is read from the index: an even index with useEven true, or an odd index with
            // useEven false, is the wrong kind. In the RVSM table, 325 with useEven true finds 330
            // at index 32 and moves up to 340.
            if (useEvenFlightLevel && indexOfLegalMaxFlightlevelt%2 == 0) {
                indexOfLegalMaxFlightlevelt++;
            }
            else if (!useEvenFlightLevel && indexOfLegalMaxFlightlevelt%2 == 1) {
                indexOfLegalMaxFlightlevelt++;
            }

            if (indexOfLegalMaxFlightlevelt < 0) {
                indexOfLegalMaxFlightlevelt = 0;
            }

            // At the top of the table the step up can run past the end, so the last level is used
            // whatever its parity; 560 in the RVSM table yields 550 for either parity.
            if (indexOfLegalMaxFlightlevelt >= m_flightLevelData[cruiseTable].Count) {
                indexOfLegalMaxFlightlevelt = m_flightLevelData[cruiseTable].Count - 1;
            }
            
            return m_flightLevelData[cruiseTable][indexOfLegalMaxFlightlevelt];
        }

        /// <summary>
        /// Snaps a level down onto the table. It takes the largest table level not above the
        /// request and, when that index has the wrong parity, steps one index down. A request of 0,
        /// or one below the first table level, returns 0.
        /// </summary>
        private static int getLowerOrEqualLegalFlightLevel(CruiseTableType cruiseTable, int maxFlightLevel, bool useEvenFlightLevel) {
            if (maxFlightLevel == 0) {
                return 0;
            }

            if (m_flightLevelData[cruiseTable].First() > maxFlightLevel) {
                return 0;
            }

            // First cannot fail here, because the check above guarantees that the first table
            // level is not above the request.
            int legalMaxFlightLevel = m_flightLevelData[cruiseTable].Where(flightLevel => flightLevel <= maxFlightLevel).OrderByDescending(flightLevel => flightLevel).First();
            int indexOfLegalMaxFlightlevelt = m_flightLevelData[cruiseTable].IndexOf(legalMaxFlightLevel);

            // RVSM example: 337 finds 330 at index 32, which is even, so useEven true steps down
            // to 320 while useEven false keeps 330.
            if (useEvenFlightLevel && indexOfLegalMaxFlightlevelt % 2 == 0) {
                indexOfLegalMaxFlightlevelt--;
            }
            else if (!useEvenFlightLevel && indexOfLegalMaxFlightlevelt % 2 == 1) {
                indexOfLegalMaxFlightlevelt--;
            }

            // At the bottom the step can reach -1, and the clamp then returns the first level even
            // though it has the other parity; RVSM 15 with useEven true gives 10.
            if (indexOfLegalMaxFlightlevelt < 0) {
                indexOfLegalMaxFlightlevelt = 0;
            }

            return m_flightLevelData[cruiseTable][indexOfLegalMaxFlightlevelt];
        }

        // The method checks if even or odd Flightlevel should be used. 
        public static bool UseEvenFlightLevel(double GCCourse, double ADEPVar, string departureFir) {
	        // The magnetic track is the course minus the departure variation and is not wrapped
	        // into 0–360, so negative values fall under explicit clauses. Course 200 with
	        // variation -5 gives 205, which is even under the default rule; course 90 with
	        // variation 3 gives 87, which is odd.
	        bool useEvenFlightLevel = false;
	        // FIRs starting with SC split at 30 and 210: tracks of 210 and above, or below 30
	        // (negative ones included), are even.
	        if (departureFir.StartsWith("SC")) {
		        if ((GCCourse - ADEPVar) >= 210 || ((GCCourse - ADEPVar) < 30)) {
			        useEvenFlightLevel = true;
		        }
	        }
	        else if (departureFir.StringStartsWithAny("LP LI GM LL")) {
		        // This FIR group splits at 90 and 270: tracks of 270 and above, or below 90
		        // (negative ones included), are even.
		        if ((GCCourse - ADEPVar) >= 270 || ((GCCourse - ADEPVar) < 90) || (GCCourse - ADEPVar) <= 0) {
			        useEvenFlightLevel = true;
		        }
	        }
	        else {
		        // && binds tighter than ||, so this reads as (track above 180 and at most 360) or
		        // track at or below 0.
		        if ((GCCourse - ADEPVar) > 180 && (GCCourse - ADEPVar) <= (360) || (GCCourse - ADEPVar) <= 0) {
			        useEvenFlightLevel = true;
		        }
	        }
	        return useEvenFlightLevel;
        }

        // Cruisetable is based on standard or RVSM. VFR aircraft always use the VFR table
        public static CruiseTableType GetCruiseTable(IEAircraft aircraft, string fir, ISphericalCoordinate pos) {
	        // The VFR holding rule overrides everything else, including the FIR and the equipment.
	        if (aircraft != null && aircraft.Type.HoldingRule == Domain.ASInterfaces.EntityInterfaces.Aircraft.AircraftHoldingRules.VFR)
		        return CruiseTableType.VFRFlightLevel;

	        CruiseTableType ret = GetCruiseTable(pos, fir);


	        // An RVSM result drops to the non-RVSM table when the equipment string lacks W; a null
	        // aircraft keeps the FIR-based result.
	        if (	(ret == CruiseTableType.RVSMFlightLevel) &&
			        (aircraft != null) &&
			        !aircraft.ATCInfo.Equipment.Contains("W")) {
		        ret = CruiseTableType.NonRVSMFlightLevel;
	        }
	        return ret;
        }

        /// <summary>
        /// Chooses the table from the FIR code alone: null or empty gives RVSM, a Z prefix gives
        /// ChinaeFlightLevel, and ZK stays RVSM.
        /// </summary>
        public static CruiseTableType GetCruiseTable(ISphericalCoordinate pos, string fir) {
	        if (string.IsNullOrEmpty(fir)) {
		        return CruiseTableType.RVSMFlightLevel;
	        }

	        CruiseTableType ret = CruiseTableType.RVSMFlightLevel;

	        if (fir.StartsWith("Z")) {
		        ret = CruiseTableType.ChinaeFlightLevel;
	        }

	        // This check must follow the Z check so that ZK overrides it.
	        if (fir.StartsWith("ZK")) {
		        ret = CruiseTableType.RVSMFlightLevel;
	        }


	        return ret;
        }

        /// <summary>
        /// Builds each cruise table once, in ascending order; the helpers depend on that order and
        /// on index positions.
        /// </summary>
        private static void InitFlightLevelData() {
            List<int> ma = new List<int>();
            m_flightLevelData = new Dictionary<CruiseTableType, List<int>>();
            m_flightLevelData.Add(CruiseTableType.StandardFlightLevel, ma);
            // Standard table: the extra increment from 29 onward makes the step 20. That gives 10
            // to 290 in tens at indices 0–28, then 310, 330 … 550, for 42 entries.
            for (int i = 1; i <= 55; i++) {
                ma.Add(i*10);
                if (i >= 29) {
                    i++;
                }
            }

            List<int> ma2 = new List<int>();
            m_flightLevelData.Add(CruiseTableType.RVSMFlightLevel, ma2);
            // RVSM table: 10 to 410 in tens at indices 0–40, then 430, 450 … 550 at indices 41–47.
            // Index parity keeps alternating across the change of step.
            for (int i = 1; i <= 55; i++) {
                ma2.Add(i*10);
                if (i >= 41) {
                    i++;
                }
            }

            List<int> ma3 = new List<int>();
            m_flightLevelData.Add(CruiseTableType.VFRFlightLevel, ma3);
            // VFR table: nineteen levels, 15, 25 … 195, each offset by 5.
            for (int y = 1; y <= 19; y++) {
                ma3.Add(y*10 + 5);
            }

            List<int> ma4 = new List<int>();
            m_flightLevelData.Add(CruiseTableType.NonRVSMFlightLevel, ma4);
            // Non-RVSM table: 28 levels, 10 to 280 in tens.
            for (int n = 1; n <= 28; n++) {
                ma4.Add(n*10);
            }

            List<int> ma5 = new List<int>();
            m_flightLevelData.Add(CruiseTableType.ChinaeFlightLevel, ma5);
            // These irregular values are listed by hand; the helpers rely only on their ascending
            // order and their index parity.
            ma5.Add(20);
            ma5.Add(30);
            ma5.Add(39);
            ma5.Add(49);
            ma5.Add(59);
            ma5.Add(69);
            ma5.Add(79);
            ma5.Add(89);
            ma5.Add(98);
            ma5.Add(108);
            ma5.Add(118);
            ma5.Add(128);
            ma5.Add(138);
            ma5.Add(148);
            ma5.Add(157);
            ma5.Add(167);
            ma5.Add(177);
            ma5.Add(187);
            ma5.Add(197);
            ma5.Add(207);
            ma5.Add(217);
            ma5.Add(226);
            ma5.Add(236);
            ma5.Add(246);
            ma5.Add(256);
            ma5.Add(266);
            ma5.Add(276);
            ma5.Add(291);
            ma5.Add(301);
            ma5.Add(311);
            ma5.Add(321);
            ma5.Add(331);
            ma5.Add(341);
            ma5.Add(351);
            ma5.Add(361);
            ma5.Add(371);
            ma5.Add(381);
            ma5.Add(391);
            ma5.Add(401);
            ma5.Add(411);
            ma5.Add(430);
            ma5.Add(449);
            ma5.Add(469);
            ma5.Add(489);
            ma5.Add(509);
        }
        #endregion


		/// <summary>
		/// Builds a limit for the airport pair from fixed arguments only; no navigation data is
		/// consulted.
		/// </summary>
		public static EFlightLevelLimit GetFlightLevelLimit(IAirport departureAirport, IAirport destinationAirport) {

			return new EFlightLevelLimit("", departureAirport, destinationAirport, 999, 0,"");
        }

        /// <summary>
        /// Fills each static list that is still empty, under FLLock, and leaves non-empty lists
        /// untouched. Any exception is rethrown as a critical ASFlightException that carries the
        /// original exception text.
        /// </summary>
        public static void MakeFLLists()
        {
            try {
	            lock (FLLock){

                    if (_FLList.Count == 0)
                    {
                        _FLList.AddRange(new[] { 10, 20, 30, 40, LOWESTVALIDFLIGHTLEVELALTN, 60, 70, 80, 90, 100, 110, 120, 130, 140, 150, 160, 170, 180, 190, 200, 210, 220, 230, 240, 250, 260, 270, 280, 290, 310, 330, 350, 370, 390, 410, 430, 450, 470, 490, 510, 530, 550 });
                    }

                    if (_FLListMNPS.Count == 0)
                    {
                        _FLListMNPS.AddRange(new[] { 10, 20, 30, 40, LOWESTVALIDFLIGHTLEVELALTN, 60, 70, 80, 90, 100, 110, 120, 130, 140, 150, 160, 170, 180, 190, 200, 210, 220, 230, 240, 250, 260, 270, 280, 290, 310, 310, 320, 320, 330, 330, 340, 340, 350, 350, 360, 360, 370, 370, 380, 380, 390, 390, 390, 410, 430, 450, 470, 490, 510, 530, 550 });
                    }

                    if (_FLListNONRVSM.Count == 0)
                    {
                        _FLListNONRVSM.AddRange(new[] { 10, 20, 30, 40, LOWESTVALIDFLIGHTLEVELALTN, 60, 70, 80, 90, 100, 110, 120, 130, 140, 150, 160, 170, 180, 190, 200, 210, 220, 230, 240, 250, 260, 270, 280 });
                    }

                    if (_FLListNONRADIO.Count == 0)
                    {
                        _FLListNONRADIO.AddRange(new[] { 10, 20, 30, 40, LOWESTVALIDFLIGHTLEVELALTN, 60, 70, 80, 90, 100, 110, 120, 130, 140, 150, 160, 170, 180, 190, 200, 210, 220, 230, 240 });
                    }
                    if (_FLListUK.Count == 0)
                    {
                        _FLListUK.AddRange(new[] { 10, 20, 30, 40, LOWESTVALIDFLIGHTLEVELALTN, 60, 70, 80, 90, 100, 110, 120, 130, 140, 150, 160, 170, 180, 190, 200, 210, 220, 230, 240, 250, 260, 270, 280, 290, 300, 310, 320, 330, 340, 350, 360, 370, 380, 390, 400, 410, 430, 450, 470, 490, 510, 530, 550 });
                    }

                    if (_FLListUU.Count == 0)
                    {
                        // UU and ZZ share their levels up to 266 and use different spacing above
                        // that.
                        _FLListUU.AddRange(new[] { 31, 39, 49, 59, 69, 79, 89, 98, 108, 118, 128, 138, 148, 157, 167, 177, 187, 197, 207, 217, 226, 236, 246, 256, 266, 282, 299, 315, 331, 348, 364, 381, 397, 431, 463, 495, 528 });
                    }

                    if (_FLListZZ.Count == 0)
                    {
                        _FLListZZ.AddRange(new[] { 31, 39, 49, 59, 69, 79, 89, 98, 108, 118, 128, 138, 148, 157, 167, 177, 187, 197, 207, 217, 226, 236, 246, 256, 266, 276, 295, 315, 335, 354, 374, 394, 414, 434, 454, 474, 494 });
                    }

                    if (_FLListVFR.Count == 0)
                    {
                        _FLListVFR.AddRange(new[] { 15, 25, 35, 45, 55, 65, 75, 85, 95, 105, 115, 125, 135, 145, 155, 165, 175, 185, 195 });
                    }
	            }
            }
            catch (Exception ex) {
		        throw new ASFlightException(ex.ToString(), SeverityLevel.Critical);
	        }
        }

        /// <summary>
        /// Returns true only when snapping down leaves the level unchanged. With a missing
        /// aircraft, airport or position, GetLegalFlightLevel echoes the input, so the answer is
        /// true.
        /// </summary>
        public static bool IsInAccordanceWithEvenOdd(int givenFL, IEAircraft aircraft, IAirport dep, IAirport dest)
        {
            int shouldBe = GetLegalFlightLevel(givenFL, aircraft, dep, dest);

            if (shouldBe != givenFL) 
                return false;
                                	
            return true;
        }

        /// <summary>
        /// Returns the snapped level whichever branch is taken; descendingFlightLevel decides
        /// whether the snap goes down or up.
        /// </summary>
        public static int GetLegalFlightLevelInAccordanceWithEvenOdd(int givenFL, IEAircraft aircraft, IAirport dep, IAirport dest, bool descendingFlightLevel)
        {
            int shouldBe = GetLegalFlightLevel(givenFL, aircraft, dep, dest, descendingFlightLevel);

            if (shouldBe != givenFL)
                return shouldBe;

            return givenFL;
        }

        /// <summary>
        /// Repeats the course, even/odd and cruise-table choice of GetInitialFlightlevel for any
        /// given level, then snaps that level down or up. Without an aircraft or airport positions,
        /// the input comes back unchanged.
        /// </summary>
        public static int GetLegalFlightLevel(int givenFL, IEAircraft aircraft, IAirport departureAirport, IAirport destinationAirport,
	        bool descendingFlightLevel = true)
        {
            int result = givenFL;

            if (aircraft != null && departureAirport != null && departureAirport.Position != null && destinationAirport != null && destinationAirport.Position != null)
            {
                ASPoint depPointSphere = new ASPoint(new ASPoint(departureAirport.Position).SpherePos2D);
                ASPoint destPointSphere = new ASPoint(new ASPoint(destinationAirport.Position).SpherePos2D);

                double GCcourse = depPointSphere.CalculateAngle(destPointSphere).GetAngleValue(AngleSystemType.North);
                double ADEPvar = departureAirport.MagneticVariation;
                string depFIR = "";
                if (departureAirport.FIR != null)
                {
                    depFIR = departureAirport.FIR;
                }
                else
                {
                    m_log.WarningFormat("Airport {0} has no associated FIR, even/odd calculation may be incorrect", departureAirport.Id);
                }


                bool useEvenFlightLevel = UseEvenFlightLevel(GCcourse, ADEPvar, depFIR);
                CruiseTableType cruiseTable = GetCruiseTable(aircraft, departureAirport.FIR, departureAirport.Position);

                if (descendingFlightLevel)
                {
                    result = getLowerOrEqualLegalFlightLevel(cruiseTable, givenFL, useEvenFlightLevel);
                }
                else
                {
                    result = getHigherOrEqualLegalFlightLevelUp(cruiseTable, givenFL, useEvenFlightLevel);
                }
            }

            return result;
        }
        
        #region Thread safety methods

        /// <summary>
        /// Checks whether the route's level is too high to climb to and descend from within the
        /// route distance, using the given landing mass for climb performance.
        /// </summary>
        public static FlightLevelHigherThanMaxValidationResult IsFlightlevelHigherThanMax(
	        EFlightSpecification flightSpec,EFlightRoute flightRoute, SpecificRouteType specificRouteType, ASMass landingMass)
        {
            lock (IsFlightlevelHigherThanMaxLock)
            {
                var result = new FlightLevelHigherThanMaxValidationResult();
                try
                {
                    IAirport departureAirport = FlightRouteExtensionMethods.DepartureAirport(flightSpec, specificRouteType);
                    IAirport destinationAirport = FlightRouteExtensionMethods.DestinationAirport(flightSpec, specificRouteType);
                    IEAircraft aircraft = flightSpec.Aircraft;
                    int flightLevel = flightRoute.FlightLevel;

                    AircraftDataUtilities acData = new AircraftDataUtilities(aircraft);

                    EAircraftClimbProfile climbProfile = acData.GetClimbProfile();
                    IEAircaftClimbPerformance climbTo = acData.GetInterpolatedClimbPerformance(climbProfile, flightLevel, landingMass);

                    EAircraftDescendProfile descentProfile = acData.GetDescentProfile();
                    IEDescendPerformance descentFrom = acData.GetInterpolatedDescentPerformance(descentProfile, flightLevel);

                    // For direct routes, this route distance includes the configured SID and STAR
                    // lengths.
                    var routeDistance = GetRouteDistance(flightSpec, flightRoute, true);

                    double climbDistance = climbTo.DistanceCovered.In(new NauticalMile());
                    double acentDistance = descentFrom.DistanceCovered.In(new NauticalMile());
                    // Example: a climb of 120 plus a descent of 110 against a route distance of
                    // 200 gives 230 > 200, so the level is too high.
                    result.HigherThanMax = (climbDistance + acentDistance) > routeDistance;
                    if (result.HigherThanMax)
                    {
                        // The search can end at the floor of 50, which may be at or above a low
                        // requested level; in that case the level is reported as not too high.
                        int dummy = GetHighestValidFlightLevel(aircraft, flightLevel, routeDistance, landingMass, true);
                        if (dummy >= flightLevel)
                            result.HigherThanMax = false;  

                        // The suggested level is snapped down to a legal even/odd level for the
                        // leg's airports.
                        result.HighestValidFlightLevel = GetLegalFlightLevel(dummy, aircraft, departureAirport, destinationAirport);
                    }
                }
                catch (Exception ex)
                {
                    // Any failure, including the rethrow from GetHighestValidFlightLevel, reports
                    // the level as too high and sets the error message.
                    result.HigherThanMax = true;
                    result.ErrorMessage = "An error occurred during checking flightLevel for alternate is highter than max!";
                    ASLogManager.Instance.GetLogger(typeof(MFlightLevelCalculator)).FatalErrorFormat("An error occurred during checking flightLevel for alternate is highter than max - ACFT={1} - {0}", ex, flightSpec.Aircraft.Name);
                }

                return result;
            }
        }


        /// <summary>
        /// Walks the level down in steps of 10 until climb plus descent fits the route distance or
        /// the level reaches 0, then raises anything below 50 to 50. The steps keep the request's
        /// offset, so 337 tries 327, 317 and so on. On an exception the request is returned, or
        /// rethrown when throwException is set.
        /// </summary>
        public static int GetHighestValidFlightLevel(IEAircraft aircraft, int flightlevel, double routeDistance, ASMass landingMass, bool throwException = false) {
	        int dummy = flightlevel;

	        try {
		        AircraftDataUtilities acData = new AircraftDataUtilities(aircraft);
		        EAircraftClimbProfile climbProfile = acData.GetClimbProfile();
		        EAircraftDescendProfile descentProfile = acData.GetDescentProfile();

		        bool higherThanMax;
		        // Both profiles are read once before the loop; only the interpolated performance
		        // is recomputed for each candidate level.
		        do {
			        IEAircaftClimbPerformance climbTo = acData.GetInterpolatedClimbPerformance(climbProfile, dummy,
				        landingMass);
			        IEDescendPerformance descentFrom = acData.GetInterpolatedDescentPerformance(descentProfile, dummy);

			        double climbDistance = climbTo.DistanceCovered.In(new NauticalMile());
			        double acentDistance = descentFrom.DistanceCovered.In(new NauticalMile());

			        higherThanMax = (climbDistance + acentDistance) > routeDistance;
			        if (higherThanMax) {
				        dummy -= 10;
			        }
		        } while ((higherThanMax) && (dummy > 0));

		        // The floor also applies when the loop stopped at 0, so the returned level need
		        // not fit the route.
		        if (dummy < LOWESTVALIDFLIGHTLEVELALTN) {
			        dummy = LOWESTVALIDFLIGHTLEVELALTN;
		        }
	        }
	        catch (Exception ex) {
		        dummy = flightlevel;

		        string msg =
			        $"An error occurred during fetching highest valid flightLevel for alternate - ACFT={aircraft.Name}";
                ASLogManager.Instance.GetLogger(typeof(MFlightLevelCalculator)).CriticalError(msg + " - {0}", ex);
		        if (throwException) {
			        throw;
		        }
	        }

	        return dummy;
        }

        /// <summary>
        /// The distance is the accumulated distance at the last point of the complete route path. A
        /// direct route with no accumulated distance uses the airport-to-airport distance instead,
        /// and direct routes also add the SID and STAR defaults. The larger of this value and
        /// RouteDistance is returned.
        /// </summary>
        public static double GetRouteDistance(EFlightSpecification flightSpec,EFlightRoute flightRoute,bool useDefaultDistance = true) {
	        // Configuration for the specification's user is read only when default distances are
	        // wanted; otherwise both lengths stay null.
	        ASLength sidDistance = useDefaultDistance ? ASLength.Create(new NauticalMile(),ConfigurationHelper.GetConfiguration(flightSpec.User).StamData.SIDDist) : null;
	        ASLength starDistance = useDefaultDistance ? ASLength.Create(new NauticalMile(),ConfigurationHelper.GetConfiguration(flightSpec.User).StamData.STARDist) : null;

	        var atcRoute = flightRoute.GetCompleteRoutePath().ToList();
	        double alternateDistance = (atcRoute == null || (!atcRoute.Any()))?0:atcRoute.Last().Distance_accumulated;
                
	        if (flightRoute.IsDirectRoute) {
		        // Only a zero path distance is replaced, and only when both airports are known and
		        // differ, so a route back to its own airport stays at 0.
		        if (Math.Abs(alternateDistance) < double.Epsilon) {
			        if (flightRoute.DepartureAirport?.Airport != null) {
				        if (flightRoute.DestinationAirport?.Airport != null) {
                            if (flightRoute.DepartureAirport.Airport != flightRoute.DestinationAirport.Airport)
                            {
                                alternateDistance = flightRoute.DepartureAirport.Airport.Position.CalcDistanceTo(flightRoute.DestinationAirport.Airport.Position, true);                        
                            }
				        }
			        }
		        }

		        alternateDistance += ((sidDistance == null)?0:sidDistance.In(new NauticalMile())) + (starDistance == null ? 0 : starDistance.In(new NauticalMile()));  //should be zero as the ASLength is null if useDefaultDistance is false
	        }

	        // Example: a direct route with an airport distance of 120, plus SID 10 and STAR 15,
	        // gives 145; a RouteDistance of 130 is smaller, so 145 is returned.
	        if (flightRoute.RouteDistance.In(new NauticalMile()) > alternateDistance) {
                return flightRoute.RouteDistance.In(new NauticalMile());
	        }

	        return alternateDistance;
        }
        #endregion
    }
}
