/*
 * Turns the text returned by a flight calculation into a flight log for a given flight
 * specification and route. DoParse checks the inputs, then doParse wraps the text in an
 * MMainLogStringParser and pulls keyed values from it. It checks that the text's GUID matches the
 * specification, gathers times, fuel masses, flight-level limits, ATC data, airport and waypoint
 * lists, and writes some values straight onto the route it was given. createFlightLog and
 * createFuelPackage then build the log from a copy of the specification's aircraft state. Most
 * steps are protected virtual so a subclass can change a single stage and keep the rest.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.Entity.FlightLog;
using SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Ressources;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.Aircraft;
using SelnoTix.NavigationDatabase.Interfaces;
using IAirport = SelnoTix.NavigationDatabase.Interfaces.IAirport;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASStringUtility;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Pressure;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE;

namespace SelnoTix.Domain.ASFlight
{
    /// <summary>
    /// Has no fields of its own apart from a shared static logger, so one instance can parse any
    /// number of texts in turn.
    /// </summary>
    public class MFlightLogParser : IMFlightLogParser
    {
        /// <summary>
        /// Static logger shared by all instances, used only for debug messages about optional
        /// values that could not be parsed.
        /// </summary>
        private static ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(ASLogManager));
        public MFlightLogParser()
        {
        }

        #region IMFlightLogParser Members

        /// <summary>
        /// Returns true with a log in retVal when parsing succeeds. The base validateArgs throws on
        /// each failed check instead of returning false, so the false-with-null path is reached
        /// only if an override returns false. Parse errors surface as exceptions from doParse, not
        /// as a false result.
        /// </summary>
        public virtual bool DoParse(string mainLogString, EFlightSpecification flightSpec, EFlightRoute route, out IFlightLog retVal)
        {
           

            if (!validateArgs(mainLogString, flightSpec))
            {
                retVal = null;
                return false;
            }

            retVal = doParse(mainLogString, route, flightSpec);

            return retVal != null;
        }

        /// <summary>
        /// Checks the text is non-empty and the specification has a non-empty UniqueId and an
        /// aircraft state. The state is needed later, because createFlightLog copies it as the ramp
        /// state.
        /// </summary>
        protected virtual bool validateArgs(string mainLogString, EFlightSpecification flightSpec)
        {
            if (mainLogString.Length == 0)
            {
                throw new Exception("Mainlong string contains no data!");
            }

            if (flightSpec.UniqueId == Guid.Empty)
            {
                throw new Exception("Flightspec has no unique id");
            }

            if (flightSpec.AircraftState == null)
            {
                throw new Exception("No aircraft state specified in flight specification");
            }

            return true;
        }

        /// <summary>
        /// Main parsing pass. Required values (GUID, flight times, mandatory fuels, alternate
        /// distances) throw when missing or malformed. Optional values fall back to null, zero, NaN
        /// or the specification's own data. The route passed in has RouteKey, RouteWaypoints and
        /// CalculatedATCRoute set on it, so callers see the route changed even when an exception
        /// ends parsing later.
        /// </summary>
        protected virtual IFlightLog doParse(string mainLogString, EFlightRoute flightRoute, EFlightSpecification flightSpec)
        {
            if (string.IsNullOrEmpty(mainLogString)) { throw new ArgumentNullException("mainLogString"); }

            // Created through a virtual factory so a subclass can supply its own parser; every
            // later read in this method goes through this single instance.
            MMainLogStringParser parser = CreateMainlogStringParser(mainLogString);

            if (flightSpec == null) { throw new ArgumentNullException("flightspec"); }

            Guid flightLogGuid = Guid.Empty;
            if (!parser.ParseGuid(out flightLogGuid))
            {
                throw new ArgumentException("Flight-spec has no unique id");
            }

            if (flightSpec.UniqueId != flightLogGuid)
            {
                throw new PPSFlightCalculatorAdapterException(Strings.ERR_PPS_CALC_RESULT_FILE_DOES_NOT_MATCH_FLIGHT_SPEC);
            }

            EFlightTimePackage flightTimes;
            // Flight times are mandatory; the error names TIMEDEST as the value that failed.
            if (!parser.ParseFlightTimes(out flightTimes))
            {
                throw new PPSFlightCalculatorAdapterException(string.Format(Strings.ERR_PPS_CALC_RESULT_FILE_CONTAINS_INVALID_DATA, "TIMEDEST"));
            }

            DateTime timeOfDeparture;
            // The departure time is optional in the text. When it is absent, the specification's
            // own DepartureTime is used, so the log always has one.
            if (!parser.ParseTimeOfDeparture(out timeOfDeparture))
            {
                timeOfDeparture = flightSpec.DepartureTime;
            }

            // Filled in place by doParseFuelParameters, which throws on missing mandatory fuels.
            // The false branch is reached only if an override returns false.
            Dictionary<MainLogCodes, ASMass> fuelParameters = new Dictionary<MainLogCodes, ASMass>();
            if (!doParseFuelParameters(parser, flightSpec, ref fuelParameters))
            {
                throw new Exception("Error while parsing fuel parameters");
            }

            // maxAllowedFL ends up as the lowest of up to three limits: the aircraft type's
            // maximum, the RAD limit and the MEL limit. It stays null when none of them is set.
            // For example, a type limit of 410 and a RAD limit of 350 leave 350.
            ASFlightLevel maxAllowedFL = null;

            if (flightSpec.AircraftType != null)
            {
                maxAllowedFL = flightSpec.AircraftType.MaxFlightLevel;
            }

            if (flightSpec.RADFlightLevelLimit != null && !(flightSpec.RADFlightLevelLimit.Flightlevel == null))
            {
                if (maxAllowedFL == null || flightSpec.RADFlightLevelLimit.Flightlevel < maxAllowedFL)
                    maxAllowedFL = flightSpec.RADFlightLevelLimit.Flightlevel;
            }

            // The MEL limit is compared through Level against the nullable MEL value. When it is
            // lower, it replaces the current limit as a new ASFeetFlightLevel.
            if (flightSpec.MelSpecification != null && flightSpec.MelSpecification.MaxFlightLevel != null)
            {
                if (maxAllowedFL == null || maxAllowedFL.Level > flightSpec.MelSpecification.MaxFlightLevel.Value.Value)
                    maxAllowedFL = new ASFeetFlightLevel(flightSpec.MelSpecification.MaxFlightLevel.Value.Value);
            }

            EFlightLevelOptimizationData optimizationData;
            // Optimization data is optional: if it cannot be parsed under the flight-level cap and
            // the default currency, the log gets null.
            if (!parser.ParseOptFlightlevel(out optimizationData, maxAllowedFL, flightSpec.DefaultCurrencyUnit))
            {
                optimizationData = null;
            }


            ASFlightLevel atcFlightlevel;
            // The success result is not checked here; whatever ParseATCFlightlevel puts in
            // atcFlightlevel is passed on to the log as it is.
            parser.ParseATCFlightlevel(out atcFlightlevel);

            bool isNotFileFlight = false;
            AFTNAddressesCollection aftnAddresses;
            // Also reports through isNotFileFlight whether the flight is not to be filed. That
            // flag is copied onto the log after it is built.
            if (!parser.ParseAFTNAddresses(out aftnAddresses, out isNotFileFlight))
            {
                aftnAddresses = null;
            }

            string atcSpeed = parser.GetValueFromMainlog("ATCSPEED", ResponseType.Any);


            // The three alternate distances are read by the enum names of their MainLogCodes, not
            // by literal keys.
            string d14avstr = parser.GetValueFromMainlog(MainLogCodes.DISTALT1.ToString(), ResponseType.Any);
            string d16harmstr = parser.GetValueFromMainlog(MainLogCodes.DISTALT2.ToString(), ResponseType.Any);
            string d17dangstr = parser.GetValueFromMainlog(MainLogCodes.DISTDALT.ToString(), ResponseType.Any);

            int d14av, d16harm, d17dang;
            // All three distances are required: if any one is missing or not an integer, the whole
            // parse fails, so no log is built with only some alternate distances.
            if (!int.TryParse(d14avstr, out d14av) || !int.TryParse(d16harmstr, out d16harm) || !int.TryParse(d17dangstr, out d17dang))
            {
                throw new Exception("Unable to parse alternate flight distances");
            }

            // The integers are taken as nautical miles, so a DISTALT1 value of 120 becomes 120 NM.
            ASLength alt1distance = ASLength.Create<NauticalMile>((int)d14av);
            ASLength alt2distance = ASLength.Create<NauticalMile>((int)d16harm);
            ASLength daltdistance = ASLength.Create<NauticalMile>((int)d17dang);

            string eetFir = parser.GetValueFromMainlog("ATCEET2", ResponseType.Any);

            // A '%' in the FIR EET value is treated as an unfilled placeholder, and parsing stops
            // with ASFlightParserException instead of storing it.
            if (eetFir != null && eetFir.Contains("%"))
            {
                throw new ASFlightParserException("Mainlog data contains %EET_FIR_PLACEHOLDER%");
            }


            // ROUTE is read as a whole section, not a single value, and trimmed before comparison.
            string atcRoute = parser.GetValueFromMainlog("ROUTE", ResponseType.Section);
            if (atcRoute != null)
            {
                atcRoute = atcRoute.Trim();

                // When the route's SID is an IMissedApproachWrapper and the ATC route starts with
                // its identifier, that prefix is cut off. For example, "ABC1 DEF GHI" with SID
                // "ABC1" becomes "DEF GHI".
                if (flightRoute != null
                    && flightRoute.SID != null && flightRoute.SID is global::SelnoTix.NavigationDatabase.Route.IMissedApproachWrapper
                    && atcRoute.StartsWith(flightRoute.SID.Identifier))
                {
                    atcRoute = atcRoute.Substring(flightRoute.SID.Identifier.Length).Trim();
                }
            }

            if (flightRoute != null)
            {
                flightRoute.RouteKey = parser.GetValueFromMainlog("ROUTEKEY", ResponseType.Any);
            }

            string ADQ = parser.GetValueFromMainlog("ADEQUATE", ResponseType.Any);
            List<SelnoTix.NavigationDatabase.Interfaces.IAirport> adequateAirports = null;
            // Failing to parse the adequate airport list is only logged, and adequateAirports may
            // then still be null.
            if (!string.IsNullOrEmpty(ADQ))
            {
                if (!parser.ParseAirportList(out adequateAirports, ADQ, flightSpec.User))
                {
                    s_Log.Debug("Unable to parse adequate airport list");
                }
            }

            // The specification's user-defined adequate airports are folded in whenever there are
            // any. If nothing was parsed, they become the whole list.
            if (flightSpec.UserDefinedAdequateAirportList != null && flightSpec.UserDefinedAdequateAirportList.Any())
            {
                if (adequateAirports == null)
                {
                    adequateAirports = flightSpec.UserDefinedAdequateAirportList.ToList();

                    // Make sure 'tight', resolved adequateairports string matches the user defined adq list
                    foreach (IAirport userdef_airport in flightSpec.UserDefinedAdequateAirportList)
                    {
                        ADQ += userdef_airport.Identifier;
                    }
                }
                else
                {
                    // Otherwise each user airport is appended only when no entry has the same
                    // Identifier. The comparison is an exact string match, so duplicates are not
                    // added twice.
                    foreach (IAirport adqAirportToICAO in flightSpec.UserDefinedAdequateAirportList)
                    {
                        if (adequateAirports.Find(x => x.Identifier == adqAirportToICAO.Identifier) == null)
                        {
                            adequateAirports.Add(adqAirportToICAO);
                        }
                    }
                }
            }

            // Wegpunktziele werden für das IFL gebraucht. 
            string waypointsForRouteKeyStr = parser.GetValueFromMainlog("WAYPOINTS", ResponseType.Any);
            List<IMainlogWaypoint> waypointsForRouteKey = null;
            // The waypoint list is optional; a parse failure is logged, and the route keeps its
            // old RouteWaypoints.
            if (!string.IsNullOrEmpty(waypointsForRouteKeyStr))
            {
                if (!parser.ParseWaypointList(out waypointsForRouteKey, waypointsForRouteKeyStr))
                {
                    s_Log.Debug("Unable to parse waypoint list");
                }

                // The route's waypoints are replaced only by a non-empty list, so an empty result
                // never clears them.
                if (flightRoute != null && waypointsForRouteKey != null && waypointsForRouteKey.Any())
                {
                    flightRoute.RouteWaypoints = waypointsForRouteKey;
                }
            }


            string etpWaypointListString = parser.GetValueFromMainlog("ETPMAP", ResponseType.Any);
            List<IMainlogWaypoint> etpWaypoints = null;
            // ETP waypoints are optional and are attached to the log after it is built; a failed
            // parse leaves them null or unassigned.
            if (!string.IsNullOrEmpty(etpWaypointListString))
            {
                if (!parser.ParseETPWaypointList(out etpWaypoints, etpWaypointListString))
                {
                    s_Log.Debug("Unable to parse etp waypoint list");
                }
            }

            // Warnings and errors reported in the text are collected as they are and handed to the
            // log; they do not stop parsing.
            List<PPSErrorWarning> errorWarnings = parser.ParseErrorWarnings();

            // Create the resulting flightlog
            IFlightLog retVal = createFlightLog(flightLogGuid, timeOfDeparture, flightTimes, fuelParameters,
                                                optimizationData, flightSpec, flightRoute, aftnAddresses, atcSpeed,
                                                alt1distance, alt2distance, daltdistance, atcRoute, eetFir,
                                                atcFlightlevel, adequateAirports, errorWarnings, waypointsForRouteKey);

            // These values are set after createFlightLog, so they apply whether or not an override
            // builds a different log type.
            retVal.NotFileFlight = isNotFileFlight;
            retVal.HoldingFuelDescription = parser.GetValueFromMainlog("QZHOLDINGFUELDESCRIPTION", ResponseType.Any);
            retVal.HoldingFuelMinuttes = parser.GetValueFromMainlog("QZHOLDINGMINUTES", ResponseType.Any);
            retVal.ETPWaypoints = etpWaypoints;
            retVal.SIDIdent = parser.ParseSIDIdent();
            retVal.STARIdent = parser.ParseSTARIdent();
            // ROUTEKEY is read a second time, here for the log; the earlier read went to the
            // route.
            retVal.RouteKey = parser.GetValueFromMainlog("ROUTEKEY", ResponseType.Any);

            int averageWindComp = 0;
            // Average wind and passenger counts are copied only when they parse as integers.
            // Otherwise the log keeps its own initial values.
            if (Int32.TryParse(parser.GetValueFromMainlog("AVERAGEWIND", ResponseType.Any), out averageWindComp))
            {
                retVal.AverageWindComponent = averageWindComp;
            }

            int paxAuto = 0;
            if (Int32.TryParse(parser.GetValueFromMainlog("PAXAUTO", ResponseType.Any), out paxAuto))
            {
                retVal.PaxAuto = paxAuto;
            }

            int paxInitial = 0;
            if (Int32.TryParse(parser.GetValueFromMainlog("PAXINITIAL", ResponseType.Any), out paxInitial))
            {
                retVal.PaxInitial = paxInitial;
            }

            string groundenorgyincrease = parser.GetValueFromMainlog("GL", ResponseType.Any);
            double gl = 0;
            // GainLoss is set from DESTGL only when GL is at least 8 characters long with a number
            // in characters 4 to 7 and DESTGL parses as a double. The second TryParse overwrites
            // gl, so the stored value is the DESTGL number. In every other case GainLoss is NaN,
            // which marks it as unknown rather than zero.
            if (groundenorgyincrease != null && groundenorgyincrease.Length >= 8
                && double.TryParse(groundenorgyincrease.Substring(4, 4), out gl)
                && double.TryParse(parser.GetValueFromMainlog("DESTGL", ResponseType.Any), out gl))
            {
                retVal.GainLoss = gl;
            }
            else
            {
                retVal.GainLoss = double.NaN;
            }

            string climbString = parser.GetValueFromMainlog("CLIMB", ResponseType.Any);
            // CLIMB and DESCENT each hold both distance and time in one string, for example
            // "CLIMB: 120 NM IN 0:25 HRS", and each is parsed twice by separate helpers.
            if (!string.IsNullOrEmpty(climbString))
            {
                retVal.ClimbDistance = GetClimbDistanceFromString(climbString);
                retVal.ClimbTime = GetClimbTimeFromString(climbString);
            }

            string descentString = parser.GetValueFromMainlog("DESCENT", ResponseType.Any);
            if (!string.IsNullOrEmpty(descentString))
            {
                retVal.DescentDistance = GetDescentDistanceFromString(descentString);
                retVal.DescentTime = GetDescentTimeFromString(descentString);
            }

            // PPS EXE Version for the alternate waypoints
            string ppsExeVersion = parser.GetValueFromMainlog("PPSEXEVERSION", ResponseType.Any);
            // Add ppsexe version to alternate waypoints response so that sharefiles and compatibility mechanisms can use out-dated ppsexe responses

            string alt1WaypointsString = parser.GetValueFromMainlog("ALT1WAYPOINTSNEW", ResponseType.Section);
            // Each alternate waypoint section gets a header of "ALTERNATE;PPS " plus the version,
            // with nothing between the version and the section text. With version 7 and section
            // text S, the stored value is "ALTERNATE;PPS 7S". An empty or missing section leaves
            // the property unset.
            if (!string.IsNullOrEmpty(alt1WaypointsString))
            {
                retVal.Alternate1Waypoints = "ALTERNATE;PPS " + ppsExeVersion + alt1WaypointsString;

            }
            string alt2WaypointsString = parser.GetValueFromMainlog("ALT2WAYPOINTSNEW", ResponseType.Section);
            if (!string.IsNullOrEmpty(alt2WaypointsString))
            {
                retVal.Alternate2Waypoints = "ALTERNATE;PPS " + ppsExeVersion + alt2WaypointsString;
            }

            // The departure alternate waypoints come from the TOALTWAYPOINTS1 section and get the
            // same header.
            string departureAlternateWaypointsString = parser.GetValueFromMainlog("TOALTWAYPOINTS1", ResponseType.Section);
            if (!string.IsNullOrEmpty(departureAlternateWaypointsString))
            {
                retVal.DepartureAlternateWaypoints = "ALTERNATE;PPS " + ppsExeVersion + departureAlternateWaypointsString;

            }

            return retVal;
        }
        #endregion

        /// <summary>
        /// Upper-cases the string and hands it to the shared distance parser with the prefix CLIMB.
        /// It returns null when the string or the prefix match is missing.
        /// </summary>
        private ASLength GetClimbDistanceFromString(string climbString)
        {
            if (string.IsNullOrEmpty(climbString))
            {
                return null;
            }

            string climbStringToUpper = climbString.ToUpperInvariant();

            return GetClimbDescentDistanceFromString(climbStringToUpper, "CLIMB");
        }

        /// <summary>
        /// Returns TimeSpan.Zero, not an error, when the string is empty or holds no readable time,
        /// so callers cannot tell "no data" from a zero-length climb.
        /// </summary>
        private TimeSpan GetClimbTimeFromString(string climbString)
        {
            if (string.IsNullOrEmpty(climbString))
            {
                return TimeSpan.Zero;
            }

            string climbStringToUpper = climbString.ToUpperInvariant();
            return GetClimbDescentTimeFromString(climbStringToUpper);
        }

        /// <summary>
        /// Same as the climb version, but with the prefix DESCENT.
        /// </summary>
        private ASLength GetDescentDistanceFromString(string descentString)
        {
            if (string.IsNullOrEmpty(descentString))
            {
                return null;
            }

            string descentStringToUpper = descentString.ToUpperInvariant();
            return GetClimbDescentDistanceFromString(descentStringToUpper, "DESCENT");
        }

        /// <summary>
        /// Descent time uses the same time parser as the climb, because the "IN h:mm HRS" part has
        /// the same form in both.
        /// </summary>
        private TimeSpan GetDescentTimeFromString(string descentString)
        {
            if (string.IsNullOrEmpty(descentString))
            {
                return TimeSpan.Zero;
            }

            string descentStringToUpper = descentString.ToUpperInvariant();
            return GetClimbDescentTimeFromString(descentStringToUpper);
        }

        /// <summary>
        /// Finds "PREFIX:" (with any spaces around it), keeps the text after it, and takes
        /// everything before " IN " as the distance. Example: "35000 FT   CLIMB: 120 NM IN 0:25
        /// HRS" leaves "120 NM IN 0:25 HRS", then "120 NM", then 120 nautical miles. Any text
        /// before the prefix, such as an altitude, is skipped because the match need not start at
        /// the beginning.
        /// </summary>
        private ASLength GetClimbDescentDistanceFromString(string climbDescentString, string climbDescentPrefix)
        {
            if (string.IsNullOrEmpty(climbDescentString) || string.IsNullOrEmpty(climbDescentPrefix))
            {
                return null;
            }
            string climbDescentStringToUpper = climbDescentString.ToUpperInvariant();

            // A trailing colon on the prefix is dropped, because the pattern adds its own colon;
            // "CLIMB:" and "CLIMB" behave the same.
            if (climbDescentPrefix.Trim().EndsWith(":"))
            {
                climbDescentPrefix = climbDescentPrefix.Replace(":", "");
            }
            climbDescentPrefix = climbDescentPrefix.ToUpperInvariant();

            // The prefix is put into the pattern without escaping, so it must not hold regex
            // special characters; CLIMB and DESCENT contain none.
            string s_climbDescentRegex = "(\\s)*" + climbDescentPrefix + "(\\s)*\\:(\\s)*";
            Match climbDescentMatch = Regex.Match(climbDescentStringToUpper, s_climbDescentRegex);
            if (!climbDescentMatch.Success)
            {
                return null;
            }

            // XXX FT   CLIMB: XXX NM IN X:XX HRS
            // XXX FT   DESCENT: XXX NM IN X:XX HRS
            // CLIMB: XXX NM IN X:XX HRS
            // DESCENT: XXX NM IN X:XX HRS
            climbDescentStringToUpper = climbDescentStringToUpper.Substring(climbDescentMatch.Index + climbDescentMatch.Length);

            // An index of 0 is rejected as well as -1, since " IN " at the very start leaves no
            // distance text before it.
            int inIndex = climbDescentStringToUpper.IndexOf(" IN ", StringComparison.Ordinal);
            if (inIndex <= 0)
            {
                return null;
            }

            string lengthString = climbDescentStringToUpper.Substring(0, inIndex).Trim();
            if (string.IsNullOrEmpty(lengthString))
            {
                return null;
            }

            // The unit is taken from the text first, and its suffix is then removed, so only the
            // number is left for ParseToDouble.
            ILengthUnit lengthUnit = GetLengthUnitFromString(lengthString);
            lengthString = RemoveLengthUnitFromString(lengthString, lengthUnit);

            double parsedLengthDouble = lengthString.ParseToDouble(0d);

            return ASLength.Create(lengthUnit, parsedLengthDouble);
        }

        /// <summary>
        /// Finds "IN h:mm HRS", strips the IN and HRS words, and parses the rest with
        /// TimeSpan.TryParse. Example: " IN 0:25 HRS" gives "0:25", read as 0 hours 25 minutes. Any
        /// failure returns TimeSpan.Zero.
        /// </summary>
        private TimeSpan GetClimbDescentTimeFromString(string climbDescentString)
        {
            if (string.IsNullOrEmpty(climbDescentString))
            {
                return TimeSpan.Zero;
            }

            string climbDescentStringToUpper = climbDescentString.ToUpperInvariant();

            // The digits on each side of the colon use "*", so "IN :HRS" also matches. It then
            // gives ":" and fails TryParse, which returns Zero.
            const string s_climbDescentTimeRegex = "(\\s)*IN(\\s)*(\\d)*\\:(\\d)*(\\s)*HRS";
            Match climbDescentMatch = Regex.Match(climbDescentStringToUpper, s_climbDescentTimeRegex);
            if (!climbDescentMatch.Success)
            {
                return TimeSpan.Zero;
            }

            // Only the matched part is kept, so the distance before it cannot leak into the time
            // string.
            climbDescentStringToUpper = climbDescentStringToUpper.Substring(climbDescentMatch.Index, climbDescentMatch.Length);
            string timeString = climbDescentStringToUpper.Replace("IN", string.Empty).Replace("HRS", string.Empty).Trim();

            if (string.IsNullOrEmpty(timeString))
            {
                return TimeSpan.Zero;
            }

            TimeSpan retVal = TimeSpan.Zero;
            if (!TimeSpan.TryParse(timeString, out retVal))
            {
                return TimeSpan.Zero;
            }

            return retVal;
        }

        /// <summary>
        /// Reads the unit from a suffix after a space: " NM" gives nautical miles, " KM" kilometres
        /// and " M" metres. With no suffix the unit defaults to nautical miles. So "120" and "120
        /// NM" are both read as nautical miles, and "500 M" as metres.
        /// </summary>
        private ILengthUnit GetLengthUnitFromString(string lengthValue)
        {
            // default value
            NauticalMile retVal = new NauticalMile();
            if (string.IsNullOrEmpty(lengthValue))
            {
                return retVal;
            }

            if (lengthValue.IndexOf(" NM", StringComparison.Ordinal) >= 0)
            {
                // nothing to do - already default value
                return retVal;
            }

            if (lengthValue.IndexOf(" KM", StringComparison.Ordinal) >= 0)
            {
                return new Kilometer();
            }

            // " M" is checked last, after " NM" and " KM", so any string carrying one of those
            // suffixes has already returned.
            if (lengthValue.IndexOf(" M", StringComparison.Ordinal) >= 0)
            {
                return new Meter();
            }

            return retVal;
        }

        /// <summary>
        /// Removes the suffix that matches the unit chosen by GetLengthUnitFromString, upper-casing
        /// first. For example, "2.5 KM" with Kilometer gives "2.5". A unit of any other type leaves
        /// the string unchanged.
        /// </summary>
        private string RemoveLengthUnitFromString(string lengthValue, ILengthUnit unit)
        {
            if (string.IsNullOrEmpty(lengthValue) || unit == null)
            {
                return lengthValue;
            }

            if (unit is NauticalMile)
            {
                return lengthValue.ToUpperInvariant().Replace(" NM", "");
            }
            if (unit is Kilometer)
            {
                return lengthValue.ToUpperInvariant().Replace(" KM", "");
            }
            if (unit is Meter)
            {
                return lengthValue.ToUpperInvariant().Replace(" M", "");
            }

            return lengthValue;
        }

        /// <summary>
        /// Factory hook, so a subclass can supply a parser with different lookup rules while
        /// doParse stays the same.
        /// </summary>
        protected virtual MMainLogStringParser CreateMainlogStringParser(string mainLogString)
        {
            return new MMainLogStringParser(mainLogString);
        }

        /// <summary>
        /// Builds the EFlightLog from the parsed values. It works on a copy of the specification's
        /// aircraft state and falls back to a new route when none was given. The trip package has
        /// to be set before the fuel tanks are filled, because the tank fill reads the package's
        /// total fuel.
        /// </summary>
        protected virtual IFlightLog createFlightLog(Guid flightLogGuid, DateTime tod, EFlightTimePackage flightTimes, Dictionary<MainLogCodes, ASMass> fuelParams,
            EFlightLevelOptimizationData optimizationData, EFlightSpecification flightSpec, EFlightRoute flightRoute, AFTNAddressesCollection aftnAddresses, string ATCSpeed,
            ASLength alt1distance, ASLength alt2distance, ASLength daltdistance, string ATCRoute,
            string eetFir, ASFlightLevel atcFlightlevel, List<SelnoTix.NavigationDatabase.Interfaces.IAirport> adequateAirports, List<PPSErrorWarning> ppsErrorWarnings, List<IMainlogWaypoint> waypoints)
        {
            // The ramp state is a new state built from the specification's state, so clearing the
            // load below works on rampState and not on the specification's own aircraft state.
            EAircraftState rampState = EAircraftState.CreateNewAircraftState(flightSpec.AircraftState as EAircraftState);

            // For every load type except Cargo, passengers, standard luggage, cargo and luggage
            // are cleared from the copied structure. This happens only when it has a cargo
            // compartment list.
            if (flightSpec.SelectedLoadType.TypeId != (int)ELoadTypes.Cargo
                && rampState.Structure != null
                && rampState.Structure.CargoCompartmentList != null)
            {
                // Reset compartments, if user did not select balance table based load
                rampState.Structure.PaxCompartmentList.StandardLuggageEnabled = false;
                rampState.Structure.PaxCompartmentList.EmptyPaxCompartments();
                rampState.Structure.CargoCompartmentList.RemoveAllCargo();
                rampState.Structure.CargoCompartmentList.RemoveAllLuggage();
            }

            // Without a route from the caller, one is created from the destination route
            // controller and given the specification's flight rules.
            if (flightRoute == null)
            {
                flightRoute = flightSpec.DestinationFlightRouteController.CreateFlightRoute(flightSpec.FlightRules);
                flightRoute.FlightRules = flightSpec.FlightRules;
            }

            EFlightLog retVal = new EFlightLog(rampState, tod, flightRoute)
            {
                ATCSpeed = ATCSpeed,
                AFTNAddresses = aftnAddresses,
                Parrent = flightSpec,
                ALT1Distance = alt1distance,
                ALT2Distance = alt2distance,
                DALTDistance = daltdistance,
                Id = flightLogGuid,
                EETFIR = eetFir
            };

            // Sets the fuel package and flight times together; the tank fill that follows depends
            // on TripPackage.FuelPackage existing.
            retVal.initialiseTripPackage(createFuelPackage(flightSpec, fuelParams), flightTimes);
            if (retVal.AircraftRampState.Structure != null
                && retVal.AircraftRampState.Structure.FuelTankList != null)
            {
                // The tanks are filled with the package's total fuel, so the ramp state's fuel
                // matches the calculated fuel.
                retVal.AircraftRampState.Structure.FuelTankList.SetFuel(retVal.TripPackage.FuelPackage.TotalFuel);
            }

            retVal.FlightLevelOptimizationData = optimizationData;
            retVal.CalculatedATCRoute = ATCRoute;

            // The calculated ATC route goes onto both the log and its route, so either can be read
            // later.
            if (flightRoute != null)
            {
                flightRoute.CalculatedATCRoute = ATCRoute;
            }

            retVal.ATCFlightLevel = atcFlightlevel;
            retVal.AdequateAirports = adequateAirports;
            retVal.PPSErrorWarnings = ppsErrorWarnings;
            retVal.Waypoints = waypoints;

            return retVal;
        }

        /// <summary>
        /// Maps the parsed fuel masses onto a calculated fuel package. Minimum required fuel and
        /// actual fuel always get a value, 0 lb when their key is missing. Every other property is
        /// set only when its key is present. Ballast fuel comes from the specification, not the
        /// parsed text.
        /// </summary>
        protected virtual ECalculatedFuelPackage createFuelPackage(EFlightSpecification flightSpec, Dictionary<MainLogCodes, ASMass> fuelParams)
        {
            // Two specification flags are passed to the constructor: one says whether alternate 2
            // is for information only, the other whether the NONJAR calculation is used.
            ECalculatedFuelPackage retVal = new ECalculatedFuelPackage(flightSpec.ShouldAlternate2BeUsedAsInfoOnly, flightSpec.UseNONJARCalculation);

            // Zero-pound defaults for the two values that are always set below.
            ASMass tmpActualFuel = ASMass.Create<Pound>(0.0);
            ASMass tmpMinReqFuel = ASMass.Create<Pound>(0.0);

            if (fuelParams.ContainsKey(MainLogCodes.DESTMINFUEL))
            {
                tmpMinReqFuel = fuelParams[MainLogCodes.DESTMINFUEL];
            }
            retVal.MinimumRequiredFuel = tmpMinReqFuel;

            if (fuelParams.ContainsKey(MainLogCodes.DESTMAXFUEL))
            {
                retVal.MaximumAllowedFuel = fuelParams[MainLogCodes.DESTMAXFUEL];
            }

            if (fuelParams.ContainsKey(MainLogCodes.FUELCOMP))
            {
                retVal.CompanyFuel = fuelParams[MainLogCodes.FUELCOMP];
            }

            if (fuelParams.ContainsKey(MainLogCodes.FUELCONT))
            {
                retVal.ContingencyFuel = fuelParams[MainLogCodes.FUELCONT];
            }

            if (fuelParams.ContainsKey(MainLogCodes.FUELDEST))
            {
                retVal.TripFuel = fuelParams[MainLogCodes.FUELDEST];
            }

            if (fuelParams.ContainsKey(MainLogCodes.FUELTAXI))
            {
                retVal.TaxiFuel = fuelParams[MainLogCodes.FUELTAXI];
            }

            if (fuelParams.ContainsKey(MainLogCodes.ACTFUEL))
            {
                tmpActualFuel = fuelParams[MainLogCodes.ACTFUEL];
            }
            retVal.ActualFuel = tmpActualFuel;

            if (fuelParams.ContainsKey(MainLogCodes.FUELALT1))
            {
                retVal.Alt1Fuel = fuelParams[MainLogCodes.FUELALT1];
            }

            if (fuelParams.ContainsKey(MainLogCodes.FUELALT2))
            {
                retVal.Alt2Fuel = fuelParams[MainLogCodes.FUELALT2];
            }

            if (fuelParams.ContainsKey(MainLogCodes.FUELEXTRA))
            {
                retVal.ExtraFuel = fuelParams[MainLogCodes.FUELEXTRA];
            }

            if (fuelParams.ContainsKey(MainLogCodes.FUELLDG))
            {
                retVal.LandingFuel = fuelParams[MainLogCodes.FUELLDG];
            }

            if (fuelParams.ContainsKey(MainLogCodes.MINPOSSIBLEACTFUEL))
            {
                retVal.MinimumPossibleActualFuel = fuelParams[MainLogCodes.MINPOSSIBLEACTFUEL];
            }

            if (fuelParams.ContainsKey(MainLogCodes.MINPOSSIBLETRIPFUEL))
            {
                retVal.MinimumPossibleTripFuel = fuelParams[MainLogCodes.MINPOSSIBLETRIPFUEL];
            }

            if (fuelParams.ContainsKey(MainLogCodes.ADDFUEL))
            {
                retVal.AdditionalFuel = fuelParams[MainLogCodes.ADDFUEL];
            }

            if (fuelParams.ContainsKey(MainLogCodes.ETOPSMISSINGFUELATSOMEETP))
            {
                retVal.ETOPSMissingFuelAtSomeETP = fuelParams[MainLogCodes.ETOPSMISSINGFUELATSOMEETP];
            }

            if (fuelParams.ContainsKey(MainLogCodes.FINALRESERVE))
            {
                retVal.FinalReserve = fuelParams[MainLogCodes.FINALRESERVE];
            }
            if (fuelParams.ContainsKey(MainLogCodes.QZHOLDINGFUEL))
            {
                retVal.HoldingFuel = fuelParams[MainLogCodes.QZHOLDINGFUEL];
            }

            // Ballast fuel is not in the parsed text; it is copied as the specification holds it.
            retVal.BallastFuel = flightSpec.BallastFuel;

            return retVal;
        }

        #region <<==IMPLEMENTATION OF FUEL PARAMETERS PARSING==>>

        /// <summary>
        /// Runs the mandatory pass and then the derived pass on the same dictionary. Failures
        /// inside throw, so this base version can only return true. The dictionary should start
        /// empty, because Add throws if a key is already there.
        /// </summary>
        protected virtual bool doParseFuelParameters(MMainLogStringParser mainLogParser, EFlightSpecification flightSpec, ref Dictionary<MainLogCodes, ASMass> fuelParameters)
        {
            parseMandatoryFuelParameters(mainLogParser, ref fuelParameters);
            parseDerivedFuelParameters(mainLogParser, ref fuelParameters);
            return true;
        }

        /// <summary>
        /// Adds each fuel value under its MainLogCodes key. Trip, taxi, maximum, actual and minimum
        /// required fuel are mandatory and throw when missing. Final reserve, extra, both
        /// alternates, DALT and company fuel default to 0 kg. Contingency defaults to 5% of trip
        /// fuel. The last four are added only when present. Holding fuel is added without checking
        /// whether it parsed.
        /// </summary>
        protected virtual bool parseMandatoryFuelParameters(MMainLogStringParser mainLogParser, ref Dictionary<MainLogCodes, ASMass> fuelParameters)
        {
            ASMass tripFuel = null;
            ASMass taxiFuel = null;
            ASMass maxFuel = null;
            ASMass actualFuel = null;
            ASMass minReqFuel = null;
            ASMass finalReserveFuel = null;
            ASMass extraFuel = null;
            ASMass alt1Fuel = null;
            ASMass alt2Fuel = null;
            ASMass daltFuel = null;
            ASMass companyFuel = null;
            ASMass contFuel = null;
            ASMass minpossiblefuel = null;
            ASMass minpossibletripfuel = null;
            ASMass addFuel = null;
            ASMass etopsMissingFuelAtSomeETP = null;
            ASMass qzHoldingFuel = null;

            // Trip fuel is read first, because it is the base for the contingency default further
            // down.
            if (!parseTripFuel(mainLogParser, ref tripFuel))
            {
                throw new PPSFlightCalculatorAdapterException(string.Format(Strings.ERR_PPS_CALC_RESULT_FILE_CONTAINS_INVALID_DATA, "FUELDEST"));
            }
            fuelParameters.Add(MainLogCodes.FUELDEST, tripFuel);

            // Holding fuel is optional: its parse result is not checked and its entry is added in
            // every case.
            persteHoldingFuel(mainLogParser, ref qzHoldingFuel);
            fuelParameters.Add(MainLogCodes.QZHOLDINGFUEL, qzHoldingFuel);

            if (!parseTaxiFuel(mainLogParser, ref taxiFuel))
            {
                throw new PPSFlightCalculatorAdapterException(string.Format(Strings.ERR_PPS_CALC_RESULT_FILE_CONTAINS_INVALID_DATA, "FUELTAXI"));
            }
            fuelParameters.Add(MainLogCodes.FUELTAXI, taxiFuel);

            if (!parseDestMaxFuel(mainLogParser, ref maxFuel))
            {
                throw new PPSFlightCalculatorAdapterException(string.Format(Strings.ERR_PPS_CALC_RESULT_FILE_CONTAINS_INVALID_DATA, MainLogCodes.DESTMAXFUEL));
            }
            fuelParameters.Add(MainLogCodes.DESTMAXFUEL, maxFuel);

            if (!parseActualFuel(mainLogParser, ref actualFuel))
            {
                throw new PPSFlightCalculatorAdapterException(string.Format(Strings.ERR_PPS_CALC_RESULT_FILE_CONTAINS_INVALID_DATA, MainLogCodes.ACTFUEL));
            }
            fuelParameters.Add(MainLogCodes.ACTFUEL, actualFuel);

            if (!parseMinimumRequiredFuel(mainLogParser, ref minReqFuel))
            {
                throw new PPSFlightCalculatorAdapterException(string.Format(Strings.ERR_PPS_CALC_RESULT_FILE_CONTAINS_INVALID_DATA, MainLogCodes.DESTMINFUEL));
            }
            fuelParameters.Add(MainLogCodes.DESTMINFUEL, minReqFuel);

            s_Log.Debug("Trying to parse the final reserve fuel value");

            // A missing final reserve does not fail the parse; it is stored as 0 kg.
            if (!mainLogParser.ParseFuel(MainLogCodes.FINALRESERVE, out finalReserveFuel))
            {
                s_Log.Debug("Unable to parse FINAL RESERVE - value will be estimated.");
                finalReserveFuel = ASMass.Create<Kilogram>(0);
            }
            else
            {
                s_Log.Debug(string.Format("Final reserve fuel value parsed successfully: {0}", finalReserveFuel.InPounds()));
            }

            fuelParameters.Add(MainLogCodes.FINALRESERVE, finalReserveFuel);

            if (!mainLogParser.ParseFuel(MainLogCodes.FUELEXTRA, out extraFuel))
            {
                s_Log.Debug("Unable to parse EXTRA FUEL - value set to 0 lbs");
                extraFuel = ASMass.Create<Kilogram>(0);
            }
            fuelParameters.Add(MainLogCodes.FUELEXTRA, extraFuel);

            if (!mainLogParser.ParseFuel(MainLogCodes.FUELALT1, out alt1Fuel))
            {
                s_Log.Debug("Unable to parse ALT1 fuel - value set to 0 lbs");
                alt1Fuel = ASMass.Create<Kilogram>(0);
            }
            fuelParameters.Add(MainLogCodes.FUELALT1, alt1Fuel);

            if (!mainLogParser.ParseFuel(MainLogCodes.FUELALT2, out alt2Fuel))
            {
                s_Log.Debug("Unable to parse ALT2 fuel - value set to 0 lbs");
                alt2Fuel = ASMass.Create<Kilogram>(0);
            }
            fuelParameters.Add(MainLogCodes.FUELALT2, alt2Fuel);

            if (!mainLogParser.ParseFuel(MainLogCodes.FUELDALT, out daltFuel))
            {
                s_Log.Debug("Unable to parse DALT fuel - value set to 0 lbs");
                daltFuel = ASMass.Create<Kilogram>(0);
            }
            fuelParameters.Add(MainLogCodes.FUELDALT, daltFuel);

            if (!mainLogParser.ParseFuel(MainLogCodes.FUELCOMP, out companyFuel))
            {
                s_Log.Debug("Unable to parse company fuel - value set to 0 lbs");
                companyFuel = ASMass.Create<Kilogram>(0);
            }
            fuelParameters.Add(MainLogCodes.FUELCOMP, companyFuel);

            // Contingency is not used in NONJAR mode and so the value is not
            // included in the PPS output
            if (!parseContingencyFuel(mainLogParser, ref contFuel))
            {
                s_Log.Debug("Unable to parse CONTINGENCY FUEL - value set to 5% of tripfuel");
                // The fallback is computed from trip fuel. For example, 10000 lb of trip fuel
                // gives 500 lb of contingency.
                contFuel = tripFuel * 0.05;
            }
            fuelParameters.Add(MainLogCodes.FUELCONT, contFuel);

            // These four values get a dictionary entry only when the text has them.
            // createFuelPackage checks with ContainsKey, so missing ones leave their package
            // properties unset.
            if (mainLogParser.ParseFuel(MainLogCodes.MINPOSSIBLEACTFUEL, out minpossiblefuel))
            {
                fuelParameters.Add(MainLogCodes.MINPOSSIBLEACTFUEL, minpossiblefuel);
            }

            if (mainLogParser.ParseFuel(MainLogCodes.MINPOSSIBLETRIPFUEL, out minpossibletripfuel))
            {
                fuelParameters.Add(MainLogCodes.MINPOSSIBLETRIPFUEL, minpossibletripfuel);
            }

            if (mainLogParser.ParseFuel(MainLogCodes.ADDFUEL, out addFuel))
            {
                fuelParameters.Add(MainLogCodes.ADDFUEL, addFuel);
            }

            if (mainLogParser.ParseFuel(MainLogCodes.ETOPSMISSINGFUELATSOMEETP, out etopsMissingFuelAtSomeETP))
            {
                fuelParameters.Add(MainLogCodes.ETOPSMISSINGFUELATSOMEETP, etopsMissingFuelAtSomeETP);
            }

            return true;
        }

        /// <summary>
        /// A hook for values computed from other values. This version adds nothing and reports
        /// success, and it runs after the mandatory pass, so overrides can read those entries.
        /// </summary>
        protected virtual bool parseDerivedFuelParameters(MMainLogStringParser mainLogParser, ref Dictionary<MainLogCodes, ASMass> fuelParameters)
        {
            return true;
        }

        /// <summary>
        /// Reads ACTFUEL; the single-value readers below follow the same pattern for their codes
        /// and return false when the value is absent or unreadable.
        /// </summary>
        protected virtual bool parseActualFuel(MMainLogStringParser mainLogParser, ref ASMass actualFuel)
        {
            if (!mainLogParser.ParseFuel(MainLogCodes.ACTFUEL, out actualFuel))
            {
                return false;
            }
            return true;
        }

        protected virtual bool parseMinimumRequiredFuel(MMainLogStringParser mainLogParser, ref ASMass minimumRequiredFuel)
        {
            if (!mainLogParser.ParseFuel(MainLogCodes.DESTMINFUEL, out minimumRequiredFuel))
            {
                return false;
            }
            return true;
        }

        protected virtual bool parseDestMaxFuel(MMainLogStringParser mainLogParser, ref ASMass maximumFuel)
        {
            if (!mainLogParser.ParseFuel(MainLogCodes.DESTMAXFUEL, out maximumFuel))
            {
                return false;
            }
            return true;
        }

        protected virtual bool parseTripFuel(MMainLogStringParser mainLogParser, ref ASMass tripFuel)
        {
            if (!mainLogParser.ParseFuel(MainLogCodes.FUELDEST, out tripFuel))
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Reads QZHOLDINGFUEL. Its caller ignores the returned flag, so a missing holding fuel
        /// never stops parsing.
        /// </summary>
        protected virtual bool persteHoldingFuel(MMainLogStringParser mainLogParser, ref ASMass holdingFuel)
        {
            if (!mainLogParser.ParseFuel(MainLogCodes.QZHOLDINGFUEL, out holdingFuel))
            {
                return false;
            }
            return true;
        }


        /// <summary>
        /// Returning false here is not an error; the caller falls back to 5% of trip fuel.
        /// </summary>
        protected virtual bool parseContingencyFuel(MMainLogStringParser mainLogParser, ref ASMass contingencyFuel)
        {
            if (!mainLogParser.ParseFuel(MainLogCodes.FUELCONT, out contingencyFuel))
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Taxi fuel is mandatory; when this returns false, the caller throws naming FUELTAXI.
        /// </summary>
        protected virtual bool parseTaxiFuel(MMainLogStringParser mainLogParser, ref ASMass taxiFuel)
        {
            if (!mainLogParser.ParseFuel(MainLogCodes.FUELTAXI, out taxiFuel))
            {
                return false;
            }
            return true;
        }

        protected virtual bool parseCompanyFuel(MMainLogStringParser mainLogParser, ref ASMass taxiFuel)
        {
            if (!mainLogParser.ParseFuel(MainLogCodes.FUELCOMP, out taxiFuel))
            {
                return false;
            }
            return true;
        }

        #endregion
    }
}
