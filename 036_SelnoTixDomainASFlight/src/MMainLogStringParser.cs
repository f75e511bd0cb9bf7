/*
 * Wraps a main log text in a reader and turns its coded values and sections into flight figures,
 * airports and waypoints. Lookups by code go through GetValueFromMainlog. List-shaped sections and
 * texts go through SplitLines, which yields the trimmed, non-blank lines, each split into fields.
 * Masses take their unit from WU, which is read again on every use. Most Parse methods report
 * success as a bool and reset their out value first. The reader built in the constructor is the
 * only state, so the methods can be called in any order.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Microsoft.Extensions.Logging.Abstractions;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses;
using SelnoTix.Domain.ASFlight.Entity.FlightLog;
using SelnoTix.Domain.ASFlight.Entity.FlightOptFlightlevel;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Currency;
using SelnoTix.Utility.ASUnits.Pressure;
using SelnoTix.Utility.ASUnits.Time;
using SelnoTix.Utility.MainLog.Reader;
using SelnoTix.Utility.TalnoRex;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight
{
    /// <summary>
    /// Reads the values (@@CODE value) and sections (@@STARTCODE ... @@ENDCODE) of a PPS main log
    /// (scanned by the MainLogReader) into the flight's figures. Masses are in the weight unit the
    /// log names (@@WU, kilograms when it starts with K, else pounds); times are minutes, "HHMM" or
    /// "H:MM"; list lines separate their fields with ';'.
    /// </summary>
    public class MMainLogStringParser
    {
        /// <summary>
        /// Both characters count as separators, and empty entries are removed, so "\r\n" line ends
        /// produce no empty lines.
        /// </summary>
        private static readonly char[] s_LineBreaks = { '\r', '\n' };
        /// <summary>
        /// Set once in the constructor and only read afterwards.
        /// </summary>
        private readonly MainLogReader m_Reader;

        public MMainLogStringParser(string mainLogString)
        {
            // NullLogger discards whatever the reader logs.
            m_Reader = MainLogReader.CreateFromText(mainLogString, NullLogger.Instance);
        }

        /// <summary>
        /// The text of a value or a section (Any: the value, else the section); null when absent.
        /// </summary>
        public string GetValueFromMainlog(string code, ResponseType responseType = ResponseType.Any)
        {
            // With Any, a value wins over a section of the same code; the section is consulted
            // only when no value exists.
            if (responseType != ResponseType.Section && m_Reader.GetValue(code) is MainLogValue value)
            {
                return value.Content;
            }
            if (responseType != ResponseType.Value && m_Reader.GetSection(code) is MainLogSection section)
            {
                return section.Content;
            }
            return null;
        }

        public bool ParseGuid(out Guid guid)
        {
            guid = Guid.Empty;
            // UNIQUE is tried only when UNIQUEID is absent, not when UNIQUEID holds text that is
            // not a GUID.
            return Guid.TryParse(GetValueFromMainlog("UNIQUEID", ResponseType.Value) ?? GetValueFromMainlog("UNIQUE", ResponseType.Value), out guid);
        }

        /// <summary>
        /// The trip time (TIMEDEST) is required; the other times are set when the log holds them.
        /// </summary>
        public bool ParseFlightTimes(out EFlightTimePackage flightTimes)
        {
            flightTimes = null;
            ASTime destination;
            // A missing or unreadable trip time fails the whole package, and flightTimes stays
            // null.
            if (!ParseTime("TIMEDEST", out destination))
            {
                return false;
            }
            flightTimes = new EFlightTimePackage { DestinationTime = destination };
            // Each optional time is assigned only when it parses, so the others keep the package's
            // defaults; ATCENDU feeds the endurance time.
            ASTime time;
            if (ParseTime("TIMEALT1", out time)) flightTimes.Alternate1Time = time;
            if (ParseTime("TIMEALT2", out time)) flightTimes.Alternate2Time = time;
            if (ParseTime("TIMEDALT", out time)) flightTimes.DepartureAlternateTime = time;
            if (ParseTime("TIMECONT", out time)) flightTimes.ContingencyTime = time;
            if (ParseTime("TIMEHOLD", out time)) flightTimes.HoldingTime = time;
            if (ParseTime("TIMEFINAL", out time)) flightTimes.FinalReservesTime = time;
            if (ParseTime("TIMEEXTRA", out time)) flightTimes.ExtraTime = time;
            if (ParseTime("TIMETAXI", out time)) flightTimes.TaxiTime = time;
            if (ParseTime("TIMECOMP", out time)) flightTimes.CompanyTime = time;
            if (ParseTime("TIMEMIN", out time)) flightTimes.MinimumRequiredTime = time;
            if (ParseTime("TIMEACT", out time)) flightTimes.ActualTime = time;
            if (ParseTime("ATCENDU", out time)) flightTimes.EnduranceTime = time;
            return true;
        }

        /// <summary>
        /// STD as yyyyMMddHHmm (UTC).
        /// </summary>
        public bool ParseTimeOfDeparture(out DateTime timeOfDeparture)
        {
            // An absent STD makes TryParseExact return false; the two styles yield a DateTime
            // whose Kind is UTC.
            return DateTime.TryParseExact(GetValueFromMainlog("STD", ResponseType.Value), "yyyyMMddHHmm", CultureInfo.InvariantCulture,
                DateTimeStyles.AssumeUniversal | DateTimeStyles.AdjustToUniversal, out timeOfDeparture);
        }

        public bool ParseFuel(MainLogCodes code, out ASMass fuel)
        {
            fuel = null;
            double value;
            // The enum member's name is the log code that is looked up.
            string text = GetValueFromMainlog(code.ToString(), ResponseType.Value);
            if (text == null || !PPSNumbers.TryParsePPSDouble(text, out value))
            {
                return false;
            }
            // The unit comes from WU at the moment of this call.
            fuel = ASMass.Create(value, WeightUnit);
            return true;
        }

        /// <summary>
        /// OPTFL section: one line per flight level, "FL;fuel;minutes;cost"; levels above the
        /// allowed maximum are left out.
        /// </summary>
        public bool ParseOptFlightlevel(out EFlightLevelOptimizationData optimizationData, ASFlightLevel maxAllowedFL, ICurrencyUnit currencyUnit)
        {
            optimizationData = null;
            string section = GetValueFromMainlog("OPTFL", ResponseType.Section);
            if (string.IsNullOrWhiteSpace(section))
            {
                return false;
            }
            var levels = new OptFlightlevelCollection();
            foreach (string[] fields in SplitLines(section))
            {
                int flightLevel;
                double fuel, minutes, cost;
                // One malformed line aborts the whole parse with optimizationData left null, so
                // partial tables are never returned; fields after the fourth are ignored.
                if (fields.Length < 4 || !int.TryParse(fields[0], out flightLevel) || !PPSNumbers.TryParsePPSDouble(fields[1], out fuel) ||
                    !PPSNumbers.TryParsePPSDouble(fields[2], out minutes) || !PPSNumbers.TryParsePPSDouble(fields[3], out cost))
                {
                    return false;
                }
                // A null limit keeps every level; with a limit whose Level is 350, a line starting
                // "370" is skipped.
                if (maxAllowedFL != null && flightLevel > maxAllowedFL.Level)
                {
                    continue;
                }
                // The cost is kept both as the raw number and as money in the given currency;
                // minutes become a TimeSpan.
                levels.Add(new OptFlightlevel(flightLevel)
                {
                    Fuel = ASMass.Create(fuel, WeightUnit),
                    WeightUnit = WeightUnit,
                    Time = TimeSpan.FromMinutes(minutes),
                    CostValue = cost,
                    Cost = new ASMoney(cost, currencyUnit),
                    CostCurrencyUnit = currencyUnit,
                    IsValid = true
                });
            }
            // If every line was above the limit, this still succeeds with an empty collection.
            optimizationData = new EFlightLevelOptimizationData { MainData = levels };
            return true;
        }

        /// <summary>
        /// ATCFL as "F350", "350" or "S1100" (metric).
        /// </summary>
        public bool ParseATCFlightlevel(out ASFlightLevel flightLevel)
        {
            flightLevel = null;
            string value = GetValueFromMainlog("ATCFL", ResponseType.Value);
            if (string.IsNullOrWhiteSpace(value))
            {
                return false;
            }
            int level;
            // TrimStart removes any leading run of F, A or S, so "F350" gives 350 and "S1100"
            // gives 1100.
            if (!int.TryParse(value.TrimStart('F', 'A', 'S'), out level))
            {
                return false;
            }
            // Whatever the prefix, the number goes into an ASFeetFlightLevel.
            flightLevel = new ASFeetFlightLevel(level);
            return true;
        }

        /// <summary>
        /// AFTNADDR: the AFTN addresses the flight plan is filed to, separated by spaces; the word
        /// NOFILE marks a flight that is not filed.
        /// </summary>
        public bool ParseAFTNAddresses(out AFTNAddressesCollection aftnAddresses, out bool isNotFileFlight)
        {
            aftnAddresses = null;
            isNotFileFlight = false;
            string value = GetValueFromMainlog("AFTNADDR", ResponseType.Value);
            // Only an absent code fails; an empty value succeeds with an empty collection.
            if (value == null)
            {
                return false;
            }
            aftnAddresses = new AFTNAddressesCollection();
            // Tokens may be separated by spaces, commas or semicolons. NOFILE in any case only
            // sets the flag, and duplicate addresses are all kept.
            foreach (string token in value.Split(new[] { ' ', ',', ';' }, StringSplitOptions.RemoveEmptyEntries))
            {
                if (token.Equals("NOFILE", StringComparison.OrdinalIgnoreCase))
                {
                    isNotFileFlight = true;
                }
                else
                {
                    aftnAddresses.Add(new EAFTNAddress(token.ToUpperInvariant()));
                }
            }
            return true;
        }

        /// <summary>
        /// A list of ICAO codes, four letters each, written together or separated; every code must
        /// be a known airport of the user.
        /// </summary>
        public bool ParseAirportList(out List<SelnoTix.NavigationDatabase.Interfaces.IAirport> airports, string airportList, IUser user)
        {
            // Created before any check, so a failed call still hands back a list, possibly holding
            // the airports found before the failure.
            airports = new List<SelnoTix.NavigationDatabase.Interfaces.IAirport>();
            // Dropping everything but letters and digits makes "EDDF EDDM" and "EDDF,EDDM" both
            // become "EDDFEDDM".
            string codes = new string((airportList ?? string.Empty).Where(char.IsLetterOrDigit).ToArray());
            // A null or empty list gives zero characters, passes this check and succeeds with no
            // airports.
            if (codes.Length % 4 != 0)
            {
                return false;
            }
            // The manager is requested for the current UTC time and the given user.
            var airportManager = AirportManager.GetInstance(DateTime.UtcNow, user);
            for (int i = 0; i < codes.Length; i += 4)
            {
                // Any code the manager does not resolve fails the whole list.
                SelnoTix.NavigationDatabase.Interfaces.IAirport airport = airportManager.GetAirportByICAO(codes.Substring(i, 4));
                if (airport == null)
                {
                    return false;
                }
                airports.Add(airport);
            }
            return true;
        }

        /// <summary>
        /// Same routine as ParseETPWaypointList; the text comes from the caller, not the log.
        /// </summary>
        public bool ParseWaypointList(out List<IMainlogWaypoint> waypoints, string waypointList)
            => TryParseWaypoints(waypointList, out waypoints);

        public bool ParseETPWaypointList(out List<IMainlogWaypoint> waypoints, string waypointList)
            => TryParseWaypoints(waypointList, out waypoints);

        /// <summary>
        /// The codes of the WINERRORWARNING section (the number that starts each line) that the
        /// suite knows.
        /// </summary>
        public List<PPSErrorWarning> ParseErrorWarnings()
        {
            var warnings = new List<PPSErrorWarning>();
            // A missing section gives an empty list. Lines split on spaces or semicolons, and
            // fields[0] always exists because blank lines are dropped.
            foreach (string[] fields in SplitLines(GetValueFromMainlog("WINERRORWARNING", ResponseType.Section) ?? string.Empty, ' ', ';'))
            {
                int code;
                // Non-numeric codes and numbers the enum does not define are skipped silently.
                if (int.TryParse(fields[0], out code) && Enum.IsDefined(typeof(PPSErrorWarning), code))
                {
                    warnings.Add((PPSErrorWarning)code);
                }
            }
            return warnings;
        }

        /// <summary>
        /// The raw value, null when absent.
        /// </summary>
        public string ParseSIDIdent() => GetValueFromMainlog("SID", ResponseType.Value);

        public string ParseSTARIdent() => GetValueFromMainlog("STAR", ResponseType.Value);

        private IMassUnit WeightUnit
        {
            get
            {
                // "kg" or " KGS" gives Kilogram; anything else, including an absent WU, gives
                // Pound.
                string unit = GetValueFromMainlog("WU", ResponseType.Value);
                return !string.IsNullOrEmpty(unit) && unit.Trim().StartsWith("K", StringComparison.OrdinalIgnoreCase) ? (IMassUnit)new Kilogram() : new Pound();
            }
        }

        private bool ParseTime(string code, out ASTime time)
        {
            time = null;
            string value = GetValueFromMainlog(code, ResponseType.Value)?.Trim();
            if (string.IsNullOrEmpty(value))
            {
                return false;
            }
            int hours, minutes;
            // The formats are tried in order: "H:MM", then four digits as HHMM, then plain
            // minutes. For example, "1:35" gives 60 + 35 = 95.
            string[] parts = value.Split(':');
            if (parts.Length == 2 && int.TryParse(parts[0], out hours) && int.TryParse(parts[1], out minutes))
            {
                time = ASTime.Create<Minute>(hours * 60 + minutes);
            }
            else if (value.Length == 4 && int.TryParse(value, out minutes))
            {
                // "0135" gives 1 * 60 + 35 = 95, and "0095" also gives 95, so a four-digit string
                // is never read as plain minutes.
                time = ASTime.Create<Minute>(minutes / 100 * 60 + minutes % 100);
            }
            else if (int.TryParse(value, out minutes))
            {
                // "95" gives 95 minutes.
                time = ASTime.Create<Minute>(minutes);
            }
            // Text matching no format, such as "1:2:3", leaves time null and fails.
            return time != null;
        }

        /// <summary>
        /// One waypoint a line, its fields separated by ';' in the order of MainlogWaypoint.
        /// </summary>
        private static bool TryParseWaypoints(string text, out List<IMainlogWaypoint> waypoints)
        {
            waypoints = new List<IMainlogWaypoint>();
            // Field i of a line goes to setters[i]. Only Index is converted, falling back to 0
            // when not an integer; the rest stay as trimmed strings.
            var setters = new Action<MainlogWaypoint, string>[]
            {
                (w, v) => w.Index = int.TryParse(v, out int index) ? index : 0, (w, v) => w.WaypointId = v, (w, v) => w.FlightLevel = v,
                (w, v) => w.WindDirection = v, (w, v) => w.WindVelocity = v, (w, v) => w.WindCorrection = v, (w, v) => w.SegmentMinutes = v,
                (w, v) => w.Field7 = v, (w, v) => w.Field8 = v, (w, v) => w.Distance = v, (w, v) => w.Field10 = v, (w, v) => w.WaypointInfo = v,
                (w, v) => w.Latitude = v, (w, v) => w.Longitude = v, (w, v) => w.Variation = v, (w, v) => w.AccumulatedDistance = v,
                (w, v) => w.Minutes = v, (w, v) => w.Field17 = v, (w, v) => w.TrueAirspeed = v, (w, v) => w.GroundSpeed = v,
                (w, v) => w.FuelFlowPerHour = v, (w, v) => w.Field21 = v, (w, v) => w.Field22 = v, (w, v) => w.Temperature = v,
                (w, v) => w.RemainingFuel = v, (w, v) => w.Field25 = v, (w, v) => w.Field26 = v, (w, v) => w.GridMora = v
            };
            // Null text yields no lines and succeeds with an empty list.
            foreach (string[] fields in SplitLines(text ?? string.Empty))
            {
                // A line with a single field aborts, but the waypoints already added stay in the
                // list.
                if (fields.Length < 2)
                {
                    return false;
                }
                var waypoint = new MainlogWaypoint();
                // Fields beyond the 28 setters are ignored; properties for missing trailing fields
                // keep their defaults.
                for (int i = 0; i < fields.Length && i < setters.Length; i++)
                {
                    setters[i](waypoint, fields[i].Trim());
                }
                waypoints.Add(waypoint);
            }
            return true;
        }

        private static IEnumerable<string[]> SplitLines(string text, params char[] separators)
        {
            // Without separators the fields are split on ';'.
            char[] fieldSeparators = separators.Length == 0 ? new[] { ';' } : separators;
            // Lines are trimmed before splitting, but the fields themselves are not; the result is
            // evaluated lazily on enumeration.
            return text.Split(s_LineBreaks, StringSplitOptions.RemoveEmptyEntries)
                       .Where(line => !string.IsNullOrWhiteSpace(line))
                       .Select(line => line.Trim().Split(fieldSeparators));
        }
    }
}
