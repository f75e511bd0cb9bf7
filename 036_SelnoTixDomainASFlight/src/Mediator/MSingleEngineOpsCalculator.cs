/*
 * Works out which adequate airports an aircraft flagged for single-engine reporting can reach in a
 * glide from its planned route, and which parts of the flight lie inside or outside that glide
 * range. Calculate drives every step: it checks the specification and flight log, then builds a
 * circle of glide range around each airport with SQL Server geography buffers. It keeps the
 * airports whose circles touch the route, prunes them to a covering subset, then cuts the climb,
 * cruise and descent of the flight log into sequences typed as inside or outside glide range. Nav
 * events, generated sequences and the departure and destination airports are cached in properties
 * on the instance, and later steps reuse them, so the order of calls in Calculate matters.
 * Progress and decisions go into a text report that is stored with the result on the flight
 * specification.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlTypes;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.Entity.SingleEngineOps;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.GeoUtils;
using SelnoTix.Utility.ASUnits.Length;
using Microsoft.SqlServer.Types;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    /// <summary>
    /// Each instance holds per-calculation state: the cached nav events and sequences, the
    /// departure and destination airports and the report text. Instance returns a new object on
    /// every call, so this state never carries over from one instance to another.
    /// </summary>
    public class MSingleEngineOpsCalculator : ISingleEngineOpsCalculator
    {
        /// <summary>
        /// Vertical margin added to an airport's elevation before its glide range is computed.
        /// GetSafetyMargin returns it for every aircraft, so every range is based on 1,000 ft above
        /// the field.
        /// </summary>
        private ASLength DefaultSafetyMargin = ASLength.Create(new Feet(), 1_000);
        /// <summary>
        /// Both inputs are fixed at construction. Calculate and the helpers read them through these
        /// properties and cast them to the concrete entity types where needed.
        /// </summary>
        public IEFlightSpecification FlightSpec { get; }
        public IFlightLog FlightLog { get; }

        private MSingleEngineOpsCalculator(IEFlightSpecification flightSpec, IFlightLog flightLog)
        {
            FlightSpec = flightSpec;
            FlightLog = flightLog;
        }

        /// <summary>
        /// Creates a new calculator without checking anything. Null inputs are only caught when
        /// Calculate runs.
        /// </summary>
        public static MSingleEngineOpsCalculator Instance(IEFlightSpecification flightSpec, IFlightLog flightLog)
        {
            return new MSingleEngineOpsCalculator(flightSpec, flightLog);
        }

        /// <summary>
        /// Returns an empty string on success and a message otherwise; that message is also
        /// appended to the report. Order matters here. Flight sequence events must be generated
        /// before the departure and destination airports are built from them. Those two airports
        /// must exist before filtering, because filtering seeds its list with them and excludes
        /// them from the candidates. When ShouldCalculateData finds the stored result still matches
        /// the specification, only missing range shapes are rebuilt.
        /// </summary>
        public string Calculate()
        {
            // This exit comes before CreateCalculationReport, so the instance's report text is
            // left as it was.
            if (FlightSpec?.Aircraft == null || !IsAircraftSingleEngine(FlightSpec.Aircraft) || FlightLog == null)
                return "Not ready to calculate!";

            // The interfaces are cast to the concrete entities because the result is stored on
            // EFlightSpecification and the phase events come from EFlightLog. A failed cast gives
            // null, which is reported below.
            var flightSpec = FlightSpec as EFlightSpecification;
            var flightLog = FlightLog as EFlightLog;

            // Restarts the report, so the messages below follow a fresh header line.
            CreateCalculationReport();

            if (flightSpec == null)
            {
                var msg = "Flight specification is missing or of a non-supported type!";
                AppendCalculationReport(msg);
                return msg;
            }

            if (ShouldCalculateData())
            {
                if (flightLog == null)
                {
                    var msg = "Flight log is missing or of a non-supported type!";
                    AppendCalculationReport(msg);
                    return msg;
                }

                // The stored result is replaced with an empty one up front. Any later early return
                // therefore leaves no stale data from an earlier specification.
                ClearPreviousCalculation(flightSpec);

                // A non-empty user-defined list takes precedence. The general available list is
                // used only when the user list is null or empty.
                var availableAdequateAirports =
                    flightSpec.UserDefinedAdequateAirportList == null
                        ? new List<IAirport>()
                        : flightSpec.UserDefinedAdequateAirportList.ToList();

                if (!availableAdequateAirports.Any())
                    availableAdequateAirports = flightSpec.AvailableAdequateAirportList == null
                        ? new List<IAirport>()
                        : flightSpec.AvailableAdequateAirportList.ToList();

                if (!availableAdequateAirports.Any())
                {
                    var msg = "No available adequate airports found!";
                    AppendCalculationReport(msg);
                    return msg;
                }

                var flightSequence = flightLog.GetFlightSequence();

                // A null flight sequence is treated the same as one with no nav events.
                if (!(flightSequence == null ? new List<IEFlightNavEvent>() : flightSequence.NavEvents.ToList()).Any())
                {
                    var msg = "No nav-events found in the flight sequence of the flight log! Make sure a flight calculation has been made!";
                    AppendCalculationReport(msg);
                    return msg;
                }

                // The route path is the geography line of the resolved ATC route. Every
                // glide-range test intersects airport circles with this line.
                var routePath = GetSpatialPath(flightSpec.FlightRoute);
                if (routePath == null)
                {
                    var msg = "The route path of the flight route is missing!";
                    AppendCalculationReport(msg);
                    return msg;
                }

                AppendCalculationReport("Generating nav events from the flight sequence");
                // Fills ClimbEvents, CruiseEvents and DescentEvents, which the departure,
                // destination and flight-level steps below all read.
                GenerateFlightSequenceEvents(flightLog);


                AppendCalculationReport("Get the glide ratio of the aircraft");
                // A null aircraft gives int.MinValue, which the check below rejects like any other
                // non-positive ratio.
                var glideRatio = GetGlideRatio(FlightSpec.Aircraft);
                if (glideRatio <= 0)
                {
                    var msg = "The glide ratio of the aircraft is less than or equal to zero!";
                    AppendCalculationReport(msg);
                    return msg;
                }

                var safetyMargin = GetSafetyMargin(FlightSpec.Aircraft);
                if (safetyMargin.In(new Feet()) <= 0)
                {
                    var msg = "The safety margin of the aircraft is less than or equal to zero!";
                    AppendCalculationReport(msg);
                    return msg;
                }

                AppendCalculationReport($"Glide ratio of the aircraft: {glideRatio}");
                AppendCalculationReport($"Airport safety margin: {safetyMargin.In(new Feet())} feet");

                // Must run after GenerateFlightSequenceEvents: without climb or descent events
                // these two airports get a zero range.
                DepartureAirport = CreateDepartureSingleEngineOpsAirport(FlightSpec.DepartureAirport, safetyMargin);
                DestinationAirport = CreateDestinationSingleEngineOpsAirport(FlightSpec.DestinationAirport, safetyMargin);

                // The level comes from the cruise events as well as the request, so airports are
                // sized for the highest level actually flown in cruise.
                var flightlevel = GetMaxFlightlevel(FlightSpec.Flightlevel, CruiseEvents);
                // ToList runs the lazy query once. Each airport's range shape is then computed a
                // single time, and the same objects are filtered next.
                var allAirportsWithinGlideRange = GetAirportsWithinGlideRange(availableAdequateAirports, flightlevel, routePath, glideRatio, safetyMargin).ToList();

                AppendCalculationReport(
                    $"List of airports within glide range: {GetAirportListAsString(allAirportsWithinGlideRange)}");

                // Reduces the candidates to departure, destination and the airports needed to
                // cover the route. Some ranges may shrink along the way.
                allAirportsWithinGlideRange = GetFilteredAirportList(allAirportsWithinGlideRange, routePath).ToList();

                AppendCalculationReport(
                    $"Filtered list of airports within glide range: {GetAirportListAsString(allAirportsWithinGlideRange)}");

                // Runs after filtering because sequences are classified against the range shapes
                // of the filtered airports.
                var singleEngineOpsSequenceCollection = GenerateSingleEngineOpsSequenceList(allAirportsWithinGlideRange);

                // The stored result bundles the filtered airports, the typed sequences and the
                // report text built up so far.
                flightSpec.DestinationSingleEngineOpsData = new SingleEngineOpsData(allAirportsWithinGlideRange, singleEngineOpsSequenceCollection, this.GetCalculationLog());

                ASLogManager.Instance.GetLogger(typeof(MSingleEngineOpsCalculator)).Info(
                    flightSpec.DestinationSingleEngineOpsData.GenerateReportText());
            }
            else
            {
                // Nothing is recomputed here. Only airports whose range shape is missing get one
                // rebuilt from their stored position and range.
                RefreshData(flightSpec.DestinationSingleEngineOpsData);
            }

            return "";
        }

        /// <summary>
        /// Replaces the stored result instead of emptying it in place. Callers see the text "No
        /// data available" until a new result is stored.
        /// </summary>
        private void ClearPreviousCalculation(EFlightSpecification flightSpec)
        {
            if (flightSpec == null)
                return;

            AppendCalculationReport("Clear previous calculation data");
            flightSpec.DestinationSingleEngineOpsData = new SingleEngineOpsData(new List<ISingleEngineOpsAirport>(),
                new List<ISingleEngineOpsSequence>(), "No data available");
        }

        private void RefreshData(ISingleEngineOpsData singleEngineOpsData)
        {
            if (singleEngineOpsData == null)
                return;

            RefreshAirportRanges(singleEngineOpsData.SingleEngineOpsAirportList);
        }

        /// <summary>
        /// Public and static, so stored results can have their shapes rebuilt without running a
        /// calculation. Shapes that are already present are left untouched.
        /// </summary>
        public static void RefreshAirportRanges(IEnumerable<ISingleEngineOpsAirport> singleEngineOpsAirportList)
        {
            if (singleEngineOpsAirportList == null || !singleEngineOpsAirportList.Any())
                return;

            foreach (var airport in singleEngineOpsAirportList)
            {
                if (airport.SingleEngineRangeShape == null)
                    airport.SingleEngineRangeShape = GetSingleEngineRangeShape(airport);
            }
        }

        /// <summary>
        /// Returns true (recalculate) when anything is missing, or when the stored result was made
        /// for a different aircraft, departure, destination, flight level, route or ATC route.
        /// Returns false only when all of these match. Aircraft and airports are compared with
        /// Equals; flight level, route and ATC route are compared with !=.
        /// </summary>
        private bool ShouldCalculateData()
        {
            var flightSpec = FlightSpec as EFlightSpecification;

            if (flightSpec == null)
                return true;

            if (flightSpec.Aircraft == null || 
                flightSpec.DepartureAirport == null || 
                flightSpec.DestinationAirport == null || 
                flightSpec.FlightRoute == null)
                return true;

            if (flightSpec.DestinationSingleEngineOpsData == null ||
                flightSpec.DestinationSingleEngineOpsData.SingleEngineOpsFlightSpecData == null)
                return true;

            if (!flightSpec.Aircraft.Equals(flightSpec.DestinationSingleEngineOpsData.SingleEngineOpsFlightSpecData.Aircraft))
                return true;

            if (!flightSpec.DepartureAirport.Equals(flightSpec.DestinationSingleEngineOpsData.SingleEngineOpsFlightSpecData.DepartureAirport))
                return true;

            if (!flightSpec.DestinationAirport.Equals(flightSpec.DestinationSingleEngineOpsData.SingleEngineOpsFlightSpecData.DestinationAirport))
                return true;

            if (flightSpec.Flightlevel != flightSpec.DestinationSingleEngineOpsData.SingleEngineOpsFlightSpecData.Flightlevel)
                return true;

            if (flightSpec.FlightRoute != flightSpec.DestinationSingleEngineOpsData.SingleEngineOpsFlightSpecData.FlightRoute)
                return true;

            if (flightSpec.FlightRoute.ATCRoute != flightSpec.DestinationSingleEngineOpsData.SingleEngineOpsFlightSpecData.ATCRoute)
                return true;

            return false;
        }

        /// <summary>
        /// Builds "identifier (range)" entries separated by semicolons, with ranges in nautical
        /// miles, for example "AAA (14.2);BBB (20)". Entries without an airport are skipped, and a
        /// null or empty list gives an empty string.
        /// </summary>
        private string GetAirportListAsString(IReadOnlyCollection<SingleEngineOpsAirport> airportList)
        {
            var retval = string.Empty;

            if (airportList == null || !airportList.Any())
                return retval;

            foreach (var singleEngineOpsAirport in airportList)
            {
                if (singleEngineOpsAirport?.Airport != null)
                {
                    if (string.IsNullOrEmpty(retval))
                        retval = singleEngineOpsAirport.Airport.Identifier + " (" +
                                 singleEngineOpsAirport.Range.In(new NauticalMile()) + ")";

                    else
                        retval = retval + ";" + singleEngineOpsAirport.Airport.Identifier + " (" +
                                 singleEngineOpsAirport.Range.In(new NauticalMile()) + ")";
                }
            }

            return retval;
        }

        /// <summary>
        /// Starts the report over and discards every earlier line.
        /// </summary>
        private void CreateCalculationReport()
        {
            m_CalculationLog = "Calculation in progress";
        }

        /// <summary>
        /// Starts a report first if none exists, so an append never loses the header line. Each
        /// entry goes on its own line.
        /// </summary>
        private void AppendCalculationReport(string reportText)
        {
            if (string.IsNullOrEmpty(m_CalculationLog))
                CreateCalculationReport();

            m_CalculationLog = m_CalculationLog + Environment.NewLine + reportText;
        }

        /// <summary>
        /// Newline-separated report text shared by every step of a calculation. It is stored in the
        /// result and can be read through GetCalculationLog.
        /// </summary>
        private string m_CalculationLog;
        public string GetCalculationLog() => m_CalculationLog;
        /// <summary>
        /// Prunes airports the coverage does not need. The uncovered part of the route with every
        /// airport present is measured once. Then each airport other than departure and destination
        /// is removed in turn from the current list. If the route stays fully covered, or the
        /// uncovered length does not grow, that airport is dropped for good. Removals change
        /// airportList, so later tests run against the already pruned list but still compare with
        /// the first uncovered path.
        /// </summary>
        private void TestRouteCoverage(List<SingleEngineOpsAirport> airportList, SqlGeography routePath)
        {
            var airportsToTest = airportList
                .Where(a => !IsDepartureOrDestinationAirport(a))
                .ToList();

            AppendCalculationReport($"Testing {airportsToTest.Count} airports (not including ADEP and DEST)");

            var totalPathNotCovered = GetRoutePathNotCovered(routePath, airportList);
            AppendCalculationReport($"Total path not covered: {totalPathNotCovered}");

            foreach (var singleEngineOpsAirport in airportsToTest)
            {
                AppendCalculationReport($"Testing coverage by removing: {singleEngineOpsAirport.Airport.Identifier}");

                // Airports are compared by identifier, so every entry sharing the tested
                // identifier is left out of the test list.
                var testList = new List<SingleEngineOpsAirport>(airportList.Where(a => a.Airport.Identifier != singleEngineOpsAirport.Airport.Identifier));

                var pathNotCovered = GetRoutePathNotCovered(routePath, testList);
                AppendCalculationReport($"Path not covered after removing {singleEngineOpsAirport.Airport.Identifier}: {pathNotCovered}");

                // The airport adds nothing in two cases: coverage was full and stays full without
                // it, or coverage was already incomplete and its removal leaves no longer an
                // uncovered length. When coverage was full but removal breaks it, the airport is
                // kept.
                if ((totalPathNotCovered.STIsEmpty() == true && pathNotCovered.STIsEmpty() == true) ||
                    (totalPathNotCovered.STIsEmpty() == false && pathNotCovered.STLength() <= totalPathNotCovered.STLength()))
                {
                    AppendCalculationReport($"Coverage {pathNotCovered} is the same or better than {totalPathNotCovered} - {singleEngineOpsAirport.Airport.Identifier} is removed from the initial list of airports");
                    airportList.Remove(singleEngineOpsAirport);
                }
            }
        }

        /// <summary>
        /// Returns the highest of the requested level and the rounded elevations of the cruise
        /// events. For example, a request of 100 with events at 95.4 and 120.2 gives 120. A null
        /// event list gives 0 whatever the request.
        /// </summary>
        private int GetMaxFlightlevel(int requestedFlightlevel, List<IEFlightNavEvent> cruiseEvents)
        {
            if (cruiseEvents == null)
                return 0;

            var retval = requestedFlightlevel;

            foreach (var flightNavEvent in cruiseEvents)
            {
                if (flightNavEvent.Position.Elevation > 0 && flightNavEvent.Position.Elevation > retval)
                    retval = (int) Math.Round(flightNavEvent.Position.Elevation, 0);
            }

            return retval;
        }

        /// <summary>
        /// Runs its body at most once per instance: when all three lists are already set it returns
        /// at once, so later calls reuse the same lists. If the log is not an EFlightLog or yields
        /// no events, the lists stay null.
        /// </summary>
        private void GenerateFlightSequenceEvents(IFlightLog flightlog)
        {
            if (ClimbEvents != null && DescentEvents != null && CruiseEvents != null)
                return;

            var myFlightLog = flightlog as EFlightLog;
            if (myFlightLog == null)
                return;

            var sequenceEvents = myFlightLog.GenerateFlightSequenceEvents();
            if (sequenceEvents == null)
                return;

            // A phase missing from the generated dictionary becomes an empty list, so callers can
            // use Any and FirstOrDefault on it directly.
            ClimbEvents = sequenceEvents.ContainsKey(FlightPhaseCode.ClimbPhase)
                ? sequenceEvents[FlightPhaseCode.ClimbPhase]
                : new List<IEFlightNavEvent>();
            CruiseEvents = sequenceEvents.ContainsKey(FlightPhaseCode.CruisePhase)
                ? sequenceEvents[FlightPhaseCode.CruisePhase]
                : new List<IEFlightNavEvent>();
            DescentEvents = sequenceEvents.ContainsKey(FlightPhaseCode.DescendPhase)
                ? sequenceEvents[FlightPhaseCode.DescendPhase]
                : new List<IEFlightNavEvent>();
        }

        /// <summary>
        /// Sequence caches filled by the Generate*Sequences methods; null means not yet generated.
        /// Once set, the same objects are returned on every call and are later retyped in place by
        /// the split step.
        /// </summary>
        public List<SingleEngineOpsSequence> ClimbSequences { get; set; }

        public List<SingleEngineOpsSequence> CruiseSequences { get; set; }

        public List<SingleEngineOpsSequence> DescentSequences { get; set; }

        /// <summary>
        /// Per-phase nav events from the flight log, set by GenerateFlightSequenceEvents and null
        /// until then.
        /// </summary>
        private List<IEFlightNavEvent> ClimbEvents { get; set; }
        private List<IEFlightNavEvent> CruiseEvents { get; set; }
        private List<IEFlightNavEvent> DescentEvents { get; set; }

        /// <summary>
        /// The departure range is the climb distance from the flight log. The level it is based on
        /// comes from the last cruise event, or from the last climb event when there is no cruise.
        /// Without climb events the airport keeps a zero range, a zero level and no shape.
        /// </summary>
        private SingleEngineOpsAirport CreateDepartureSingleEngineOpsAirport(IAirport departureAirport, ASLength safetyMargin)
        {
            var departureSingleEngineOpsAirport = new SingleEngineOpsAirport(departureAirport, ASLength.Zero, ASLength.Zero, safetyMargin);

            if (ClimbEvents == null || !ClimbEvents.Any())
                return departureSingleEngineOpsAirport;

            departureSingleEngineOpsAirport.Range = FlightLog.ClimbDistance;
            ASLength climbOutFlightlevel = ASLength.Zero;

            // Elevation is multiplied by 100 to get feet, so 120 becomes 12,000 ft.
            if (CruiseEvents != null && CruiseEvents.Any())
                climbOutFlightlevel = ASLength.Create(new Feet(), CruiseEvents.Last().Position.Elevation * 100);

            else if (ClimbEvents != null && ClimbEvents.Any())
                climbOutFlightlevel = ASLength.Create(new Feet(), ClimbEvents.Last().Position.Elevation * 100);

            departureSingleEngineOpsAirport.BasedOnFlightlevel = climbOutFlightlevel;
            departureSingleEngineOpsAirport.SingleEngineRangeShape =
                GetSingleEngineRangeShape(departureSingleEngineOpsAirport);

            return departureSingleEngineOpsAirport;
        }

        /// <summary>
        /// Mirrors the departure case, with the descent distance as range and the same
        /// cruise-or-climb level. Without descent events the airport keeps a zero range and no
        /// shape.
        /// </summary>
        private SingleEngineOpsAirport CreateDestinationSingleEngineOpsAirport(IAirport destinationAirport, ASLength safetyMargin)
        {
            var destinationSingleEngineOpsAirport = new SingleEngineOpsAirport(destinationAirport, ASLength.Zero, ASLength.Zero, safetyMargin);

            if (DescentEvents == null || !DescentEvents.Any())
                return destinationSingleEngineOpsAirport;

            destinationSingleEngineOpsAirport.Range = FlightLog.DescentDistance;

            var initialDescentFlightlevel = ASLength.Zero;
            if (CruiseEvents != null && CruiseEvents.Any())
                initialDescentFlightlevel = ASLength.Create(new Feet(), CruiseEvents.Last().Position.Elevation * 100);
            else if (ClimbEvents != null && ClimbEvents.Any())
                initialDescentFlightlevel = ASLength.Create(new Feet(), ClimbEvents.Last().Position.Elevation * 100);

            destinationSingleEngineOpsAirport.BasedOnFlightlevel = initialDescentFlightlevel;
            destinationSingleEngineOpsAirport.SingleEngineRangeShape =
                GetSingleEngineRangeShape(destinationSingleEngineOpsAirport);

            return destinationSingleEngineOpsAirport;
        }

        /// <summary>
        /// Builds one climb sequence, one sequence per cruise leg and one descent sequence, in that
        /// order. It then classifies the untyped cruise legs against the airports' range shapes and
        /// merges neighbours of the same type. Each phase ends where the next begins: the climb
        /// ends at the first cruise event, or at the first descent event when there is no cruise.
        /// The last cruise leg ends at the first descent event.
        /// </summary>
        private IEnumerable<ISingleEngineOpsSequence> GenerateSingleEngineOpsSequenceList(IEnumerable<ISingleEngineOpsAirport> singleEngineOpsAirportList)
        {
            var retval = new List<ISingleEngineOpsSequence>();
            var myFlightLog = FlightLog as EFlightLog;

            if (myFlightLog == null)
                return retval;

            GenerateFlightSequenceEvents(myFlightLog);
            var nextNavEvent = CruiseEvents.FirstOrDefault() ?? DescentEvents.FirstOrDefault();
            retval.AddRange(GenerateClimbSequences(ClimbEvents, nextNavEvent));

            nextNavEvent = DescentEvents.FirstOrDefault();
            retval.AddRange(GenerateCruiseSequences(CruiseEvents, nextNavEvent));

            retval.AddRange(GenerateDescentSequences(DescentEvents));
            // Only sequences of type None, that is the cruise legs, are split; climb and descent
            // keep their own types.
            SplitUndeterminedSequences(retval, singleEngineOpsAirportList);

            return MergeInsideOutsideSegments(retval);
        }

        /// <summary>
        /// Adjacent sequences of the same type become one sequence spanning the first one's entry
        /// to the last one's exit. For example, Inside, Inside, Outside, Outside, Descend becomes
        /// Inside, Outside, Descend. The input order is kept, so the list must already be in flight
        /// order.
        /// </summary>
        private IEnumerable<ISingleEngineOpsSequence> MergeInsideOutsideSegments(IEnumerable<ISingleEngineOpsSequence> sequences)
        {
            AppendCalculationReport("Merging sequences");
            var merged = new List<ISingleEngineOpsSequence>();
            foreach (var sequence in sequences)
            {
                if (!merged.Any() || merged.Last().SequenceType != sequence.SequenceType)
                {
                    AppendCalculationReport($"Skipping merge of sequence: {GetSequenceDetails(sequence)} - sequence added without merge");
                    merged.Add(sequence);
                }
                else
                {
                    AppendCalculationReport($"Merging sequences: {GetSequenceDetails(merged.Last())} and {GetSequenceDetails(sequence)}");
                    var newSequence = MergeSegments(merged.Last(), sequence);
                    merged.RemoveAt(merged.Count - 1);
                    merged.Add(newSequence);
                }
            }

            return merged;
        }

        /// <summary>
        /// Report helper. Returns an empty string when the sequence or either position is missing,
        /// so log lines do not fail on incomplete sequences. Times use the long time pattern "T".
        /// </summary>
        private string GetSequenceDetails(ISingleEngineOpsSequence sequence)
        {
            if (sequence == null || sequence.EntryPosition == null || sequence.ExitPosition == null)
                return string.Empty;

            return
                $"Type: {sequence.SequenceType.ToString()} Entry: {sequence.EntryPosition.ToIcaoString()} time: {sequence.EntryTime.ToString("T")} - Exit: {sequence.ExitPosition.ToIcaoString()} time: {sequence.ExitTime.ToString("T")}";
        }

        /// <summary>
        /// The merged sequence takes its type, entry position and entry time from the first
        /// segment, and its exit time and exit position from the second. No other property of
        /// either segment is copied.
        /// </summary>
        private ISingleEngineOpsSequence MergeSegments(
            ISingleEngineOpsSequence primarySegment,
            ISingleEngineOpsSequence secondarySegment)
        {
            return new SingleEngineOpsSequence(primarySegment.SequenceType, primarySegment.EntryPosition, primarySegment.EntryTime, secondarySegment.ExitTime) {ExitPosition = secondarySegment.ExitPosition};
        }

        /// <summary>
        /// Replaces each None sequence with what GetInsideOutsideSequenceItems returns for it: one
        /// retyped sequence, several split ones, or none. Replacements are applied from the highest
        /// index down, so inserting several items never shifts an index still waiting to be
        /// replaced. With no airports, or no None sequences, the list is left unchanged.
        /// </summary>
        private void SplitUndeterminedSequences(List<ISingleEngineOpsSequence> retval, IEnumerable<ISingleEngineOpsAirport> singleEngineOpsAirportList)
        {
            if (retval == null || !retval.Any() || singleEngineOpsAirportList == null || !singleEngineOpsAirportList.Any())
                return;

            if (retval.All(s => s.SequenceType != SingleEngineOpsSequenceType.None))
                return;

            var indexList = new Dictionary<int, List<ISingleEngineOpsSequence>>();

            for (var i = 0; i < retval.Count; i++)
            {
                var sequence = retval[i];
                if (sequence.SequenceType != SingleEngineOpsSequenceType.None)
                    continue;

                var newItems = GetInsideOutsideSequenceItems(sequence, singleEngineOpsAirportList);
                indexList.Add(i, newItems.ToList());
            }

            foreach (var replacingItem in indexList.Keys.OrderByDescending(i => i))
            {
                retval.RemoveAt(replacingItem);
                retval.InsertRange(replacingItem, indexList[replacingItem]);
            }
        }

        /// <summary>
        /// Three cases, tested against the union of all airport range shapes. A leg entirely inside
        /// the union is retyped InsideGlideRange, a leg touching none of it becomes
        /// OutsideGlideRange, and any other leg is cut by SplitSequence. The first two cases retype
        /// the existing object, which CruiseSequences also holds.
        /// </summary>
        private IEnumerable<ISingleEngineOpsSequence> GetInsideOutsideSequenceItems(ISingleEngineOpsSequence singleEngineOpsSequence, IEnumerable<ISingleEngineOpsAirport> singleEngineOpsAirportList)
        {
            var retval = new List<ISingleEngineOpsSequence>();
            var sequenceShape = GetSequenceShape(singleEngineOpsSequence);
            var singleEngineOpsRangeShapeList = singleEngineOpsAirportList.ToList();
            var shapeCollection = GetShapeCollection(singleEngineOpsRangeShapeList);

            if (shapeCollection.STContains(sequenceShape).Value)
            {
                AppendCalculationReport($"The sequence: {GetSequenceDetails(singleEngineOpsSequence)} is fully INSIDE the shape collection of the airports");
                singleEngineOpsSequence.SequenceType = SingleEngineOpsSequenceType.InsideGlideRange;
                retval.Add(singleEngineOpsSequence);

                return retval;
            }

            if (!sequenceShape.STIntersects(shapeCollection))
            {
                AppendCalculationReport($"The sequence: {GetSequenceDetails(singleEngineOpsSequence)} is fully OUTSIDE the shape collection of the airports");
                singleEngineOpsSequence.SequenceType = SingleEngineOpsSequenceType.OutsideGlideRange;
                retval.Add(singleEngineOpsSequence);

                return retval;
            }

            retval.AddRange(SplitSequence(singleEngineOpsSequence, singleEngineOpsRangeShapeList));
            return retval;
        }

        /// <summary>
        /// Only airports whose circle touches the leg are unioned. The leg minus that union leaves
        /// the parts outside glide range. The end points of those parts, sorted by distance from
        /// the leg's entry, are paired into outside segments, and the gaps between them become
        /// inside segments. The combined list is sorted by entry distance and given times in
        /// proportion to distance. When no outside segment results, an empty list is returned and
        /// the caller replaces the leg with nothing.
        /// </summary>
        private IEnumerable<ISingleEngineOpsSequence> SplitSequence(ISingleEngineOpsSequence originalSequence, IEnumerable<ISingleEngineOpsAirport> singleEngineOpsAirportList)
        {
            var sequenceShape = GetSequenceShape(originalSequence);
            var outsideAirportList = singleEngineOpsAirportList.Where(a => a.SingleEngineRangeShape != null && sequenceShape.STIntersects(a.SingleEngineRangeShape).Value);
            var outSideOperationSequences = new List<ISingleEngineOpsSequence>();
            var outsideShape = GetShapeCollection(outsideAirportList);
            AppendCalculationReport($"Getting OUTSIDE shapes for the sequence: {GetSequenceDetails(originalSequence)}");
            var outsideIntersection = sequenceShape.STDifference(outsideShape);

            var outsidePointCollection =
                GetPointsFromIntersections(outsideIntersection).OrderBy(p =>
                    CalculateDistance(originalSequence.EntryPosition, p)).ToList();

            // Points are used in pairs, so with an odd count the last point starts no segment.
            // This is only logged at debug level.
            if (outsidePointCollection.Count % 2 != 0)
                ASLogManager.Instance.GetLogger(typeof(MSingleEngineOpsCalculator))
                    .DebugFormat(
                        "SINGLE ENGINE OPS - The number of points returned from the GetPointsFromIntersections method is NOT an even number!");

            AppendCalculationReport($"Getting OUTSIDE sequences for the sequence: {GetSequenceDetails(originalSequence)}");
            outSideOperationSequences.AddRange(GetOutsideSegmentsFromPoints(originalSequence, outsidePointCollection));

            var retval = new List<ISingleEngineOpsSequence>();

            if (!outSideOperationSequences.Any())
                return retval;

            AppendCalculationReport($"Getting INSIDE sequences for the sequence: {GetSequenceDetails(originalSequence)}");
            var insideOperationSequences = GetInsideSegmentsFromOutsideSegments(originalSequence,
                outSideOperationSequences);

            retval.AddRange(outSideOperationSequences);
            retval.AddRange(insideOperationSequences);
            // Sorting by each piece's entry distance from the leg's entry puts outside and inside
            // pieces back in flight order. UpdateEntryExitTimes needs that order to chain the
            // times.
            retval = UpdateEntryExitTimes(originalSequence, retval.OrderBy(s => CalculateDistance(originalSequence.EntryPosition, s.EntryPosition)).ToList()).ToList();

            return retval;
        }

        /// <summary>
        /// Spreads the original leg's duration over the pieces in proportion to distance. Example:
        /// a leg 100 distance units long lasting 1,200 s gives 12 s per unit. A first piece 30 long
        /// then runs from the leg's entry time to 360 s later, and the next piece starts at that
        /// exit time. The list must be in flight order. If the original lacks positions or has zero
        /// length, the pieces are returned untouched. Times are written onto the given objects.
        /// </summary>
        private IEnumerable<ISingleEngineOpsSequence> UpdateEntryExitTimes(ISingleEngineOpsSequence originalSequence, IEnumerable<ISingleEngineOpsSequence> sequenceList)
        {
            var retval = new List<ISingleEngineOpsSequence>();

            if (sequenceList == null || !sequenceList.Any())
                return retval;

            if (originalSequence == null || originalSequence.EntryPosition == null || originalSequence.ExitPosition == null)
            {
                retval.AddRange(sequenceList);
                return retval;
            }

            var distanceTotal = CalculateDistance(originalSequence.EntryPosition, originalSequence.ExitPosition);
            var timeTotal = originalSequence.ExitTime.Subtract(originalSequence.EntryTime);

            if (Math.Abs(distanceTotal) < double.Epsilon)
            {
                retval.AddRange(sequenceList);
                return retval;
            }

            var timePerNm = timeTotal.TotalSeconds / distanceTotal;
            var firstSegment = sequenceList.First();
            firstSegment.EntryTime = originalSequence.EntryTime;
            ISingleEngineOpsSequence previous = null;

            foreach (var sequence in sequenceList)
            {
                AppendCalculationReport($"Updating the sequence: {GetSequenceDetails(sequence)}");

                if (previous != null)
                {
                    sequence.EntryTime = previous.ExitTime;
                    AppendCalculationReport($"Setting Entry time: {sequence.EntryTime.ToString("T")}");
                }

                sequence.ExitTime = sequence.EntryTime.AddSeconds(CalculateDistance(sequence.EntryPosition, sequence.ExitPosition) * timePerNm);
                AppendCalculationReport($"Setting Exit time: {sequence.ExitTime.ToString("T")}");
                retval.Add(sequence);
                previous = sequence;
            }

            // A gap between the last piece's exit and the leg's exit is only logged as a warning;
            // the computed times are kept.
            if (CalculateDistance(previous.ExitPosition, originalSequence.ExitPosition) > 0.01)
                ASLogManager.Instance.GetLogger(typeof(MSingleEngineOpsCalculator)).Warning("The exit position of the last sequence is different from the exit position of the original sequence! This should not be possible!");

            return retval;
        }

        /// <summary>
        /// Turns the gaps between outside segments into inside segments. The first runs from the
        /// leg's entry to the first outside segment, unless that segment starts within 1 of the
        /// entry. Others fill each gap between consecutive outside segments, and a last one follows
        /// the final outside segment when more than 0.1 of the leg remains. Most exit times stay at
        /// DateTime.MinValue here because UpdateEntryExitTimes recomputes them. The list of outside
        /// segments must not be empty.
        /// </summary>
        private IEnumerable<SingleEngineOpsSequence> GetInsideSegmentsFromOutsideSegments(
            ISingleEngineOpsSequence originalSequence,
            IEnumerable<ISingleEngineOpsSequence> outsideSegments)
        {
            var retval = new List<SingleEngineOpsSequence>();
            var sortedOutsideSegments =
                outsideSegments.OrderBy(s => CalculateDistance(originalSequence.EntryPosition, s.EntryPosition))
                    .ToList();

            ISingleEngineOpsSequence previousSegment = null;

            for (int i = 0; i < sortedOutsideSegments.Count; i++)
            {
                var outsideSegment = sortedOutsideSegments[i];

                if (i == 0 && CalculateDistance(originalSequence.EntryPosition, outsideSegment.EntryPosition) < 1)
                {
                    previousSegment = outsideSegment;
                    continue;
                }

                if (previousSegment == null)
                {
                    var aInsideSequence = new SingleEngineOpsSequence(
                        SingleEngineOpsSequenceType.InsideGlideRange, 
                        originalSequence.EntryPosition, 
                        originalSequence.EntryTime, 
                        DateTime.MinValue) { ExitPosition = outsideSegment.EntryPosition };

                    retval.Add(aInsideSequence);
                    AppendCalculationReport($"INSIDE sequence: {GetSequenceDetails(aInsideSequence)} added");
                }
                else
                {
                    var aInsideSequence = new SingleEngineOpsSequence(
                        SingleEngineOpsSequenceType.InsideGlideRange, 
                        previousSegment.ExitPosition, 
                        previousSegment.ExitTime, 
                        DateTime.MinValue) { ExitPosition = outsideSegment.EntryPosition };

                    retval.Add(aInsideSequence);
                    AppendCalculationReport($"INSIDE sequence: {GetSequenceDetails(aInsideSequence)} added");
                }

                previousSegment = outsideSegment;
            }

            if (CalculateDistance(previousSegment.ExitPosition, originalSequence.ExitPosition) > 0.1)
            {
                var anInsideSequence = new SingleEngineOpsSequence(
                    SingleEngineOpsSequenceType.InsideGlideRange, 
                    previousSegment.ExitPosition, 
                    previousSegment.EntryTime, 
                    originalSequence.ExitTime) { ExitPosition = originalSequence.ExitPosition };

                retval.Add(anInsideSequence);
                AppendCalculationReport($"INSIDE sequence: {GetSequenceDetails(anInsideSequence)} added");
            }

            return retval;
        }

        /// <summary>
        /// Pairs consecutive points: at each odd index i, points[i-1] and points[i] become the
        /// entry and exit of an outside segment, so four points give segments 0 to 1 and 2 to 3.
        /// Times mostly stay at DateTime.MinValue until UpdateEntryExitTimes fills them.
        /// </summary>
        private IEnumerable<ISingleEngineOpsSequence> GetOutsideSegmentsFromPoints(
            ISingleEngineOpsSequence originalSequence,
            IReadOnlyList<SqlGeography> points)
        {
            var retval = new List<ISingleEngineOpsSequence>();
            SqlGeography previousPoint = null;

            for (var i = 0; i < points.Count; i++)
            {
                var point = points[i];
                var pointPosition = GetPointPosition(point);
                if (previousPoint != null && i % 2 != 0)
                {
                    var segmentEntryTime = DateTime.MinValue;
                    var exitTime = DateTime.MinValue;

                    if (i == 0 && CalculateDistance(pointPosition, originalSequence.EntryPosition) < 1)
                        segmentEntryTime = originalSequence.EntryTime;

                    if (i == (points.Count - 1) && CalculateDistance(pointPosition,
                            originalSequence.EntryPosition) < 1)
                        exitTime = originalSequence.ExitTime;

                    var segmentEntryPosition = GetPointPosition(previousPoint);
                    var outsideSequence = new SingleEngineOpsSequence(
                        SingleEngineOpsSequenceType.OutsideGlideRange, 
                        segmentEntryPosition, 
                        segmentEntryTime, 
                        exitTime) { ExitPosition = pointPosition };

                    retval.Add(outsideSequence);
                    AppendCalculationReport($"OUTSIDE sequence: {GetSequenceDetails(outsideSequence)} added");
                }

                previousPoint = point;
            }

            return retval;
        }

        /// <summary>
        /// Missing inputs, or a geography that is not a point, give positive infinity. Such items
        /// therefore sort last when ordered by distance.
        /// </summary>
        private double CalculateDistance(ISphericalCoordinate position, SqlGeography sqlGeography)
        {
            if (position == null || sqlGeography == null)
                return double.PositiveInfinity;

            var otherPosition = GetPointPosition(sqlGeography);
            if (otherPosition == null)
                return double.PositiveInfinity;

            return CalculateDistance(position, otherPosition);
        }

        /// <summary>
        /// Any altitude is dropped by converting 3D coordinates to 2D before measuring. A null end
        /// gives 0, which the proportional timing treats as zero length.
        /// </summary>
        private double CalculateDistance(ISphericalCoordinate fromPosition, ISphericalCoordinate toPosition)
        {
            if (fromPosition == null || toPosition == null)
                return 0;

            var position = fromPosition.Is3DCoordinate
                ? new ASSphereCoord2D(fromPosition.Latitude, fromPosition.Longitude)
                : fromPosition;
            var destination = toPosition.Is3DCoordinate
                ? new ASSphereCoord2D(toPosition.Latitude, toPosition.Longitude)
                : toPosition;

            return position.CalcDistanceTo(destination);
        }

        /// <summary>
        /// Only Point geographies are converted; any other type gives null.
        /// </summary>
        private ISphericalCoordinate GetPointPosition(SqlGeography sqlGeography)
        {
            if (sqlGeography == null)
                return null;

            var strategyType = sqlGeography.STGeometryType();
            if (strategyType != GeoUtils.SqlGeometryTypes.Point.ToString())
                return null;

            return new ASSphereCoord2D(sqlGeography.STStartPoint().Lat.Value, sqlGeography.STStartPoint().Long.Value);
        }

        /// <summary>
        /// Unions the range circles of all given airports. Any missing circle is computed and
        /// stored on the airport itself. An empty list gives SqlGeography.Null, and the union is
        /// made valid when the geography library reports it as invalid.
        /// </summary>
        private SqlGeography GetShapeCollection(
            IEnumerable<ISingleEngineOpsAirport> singleEngineOpsAirportList)
        {
            var retval = SqlGeography.Null;

            foreach (var singleEngineOpsAirport in singleEngineOpsAirportList)
            {
                if (singleEngineOpsAirport.SingleEngineRangeShape == null)
                    singleEngineOpsAirport.SingleEngineRangeShape =
                        GetSingleEngineRangeShape(singleEngineOpsAirport);

                retval = retval.IsNull
                    ? singleEngineOpsAirport.SingleEngineRangeShape
                    : retval.STUnion(singleEngineOpsAirport.SingleEngineRangeShape);
            }

            if (retval.STIsValid() == false)
                retval = retval.MakeValid();

            return retval;
        }

        /// <summary>
        /// STPointN is 1-based, so the loop runs from 1 to STNumPoints. For lines and multipoints
        /// every vertex is returned. Other types, such as polygons and collections, are logged as a
        /// warning and give an empty list.
        /// </summary>
        private IEnumerable<SqlGeography> GetPointsFromIntersections(SqlGeography intersections)
        {
            var retval = new List<SqlGeography>();
            if (intersections == null || intersections.IsNull || intersections.STIsEmpty())
                return retval;

            var type = intersections.STGeometryType();

            if (type == GeoUtils.SqlGeometryTypes.MultiPoint.ToString() ||
                type == GeoUtils.SqlGeometryTypes.MultiLineString.ToString() ||
                type == GeoUtils.SqlGeometryTypes.LineString.ToString())
            {
                for (var i = 1; i <= intersections.STNumPoints(); i++)
                {
                    var point = intersections.STPointN(i);
                    retval.Add(point);
                }
            }

            else if (type == GeoUtils.SqlGeometryTypes.Point.ToString())
            {
                retval.Add(intersections);
            }

            else
            {
                ASLogManager.Instance
                    .GetLogger(typeof(MSingleEngineOpsCalculator))
                    .WarningFormat("The SqlGeography type: {0} is not supported!! The returned point collection is empty",
                        new object[] {type});
            }

            return retval;
        }

        /// <summary>
        /// Builds a two-point WKT LINESTRING from entry to exit in SRID 4326 (WGS 84). Both
        /// positions must be set, because GetSpatialString reads them directly.
        /// </summary>
        private SqlGeography GetSequenceShape(ISingleEngineOpsSequence sequence)
        {
            if (sequence == null)
                return null;

            var lineString = $"{GetSpatialString(sequence.EntryPosition)}, {GetSpatialString(sequence.ExitPosition)}";
            var geography = SqlGeography.STLineFromText(new SqlChars("LINESTRING( " + lineString + " ) "), 4326);

            if (geography.STIsValid() == false)
                geography = geography.MakeValid();

            return geography;
        }

        /// <summary>
        /// WKT expects longitude before latitude. The invariant culture keeps the decimal separator
        /// a period whatever the current locale.
        /// </summary>
        public static string GetSpatialString(ISphericalCoordinate position)
        {
            return $"{position.Longitude.ToString(CultureInfo.InvariantCulture)} {position.Latitude.ToString(CultureInfo.InvariantCulture)}";
        }

        /// <summary>
        /// Produces a single Climb sequence from the departure airport's position at the planned
        /// departure time to the start of the next phase. Without a next event its exit position
        /// stays unset. Once ClimbSequences is set, the arguments are ignored and the cached list
        /// is returned.
        /// </summary>
        private IEnumerable<SingleEngineOpsSequence> GenerateClimbSequences(
            List<IEFlightNavEvent> climbEvents,
            IEFlightNavEvent nextNavEvent)
        {
            if (ClimbSequences != null)
                return ClimbSequences;

            ClimbSequences = new List<SingleEngineOpsSequence>();

            if (climbEvents == null || !climbEvents.Any())
                return ClimbSequences;

            // Without a next event the climb is timed up to the last climb event's exit.
            var climbSequence = new SingleEngineOpsSequence(
                SingleEngineOpsSequenceType.Climb, 
                DepartureAirport.Airport.Position, 
                FlightSpec.DepartureTime, 
                nextNavEvent != null ? nextNavEvent.EntryTime : climbEvents.Last().ExitTime);

            if (nextNavEvent != null)
                climbSequence.ExitPosition = nextNavEvent.Position;

            ClimbSequences.Add(climbSequence);

            return ClimbSequences;
        }

        /// <summary>
        /// Creates one None-typed sequence per cruise event, each running to the next event's
        /// position and entry time. The last one runs to nextNavEvent when given and otherwise has
        /// no exit. Cached like the climb list; GetCruiseSequencesWithinRange may be the first
        /// caller.
        /// </summary>
        private IEnumerable<SingleEngineOpsSequence> GenerateCruiseSequences(
            List<IEFlightNavEvent> cruiseEvents,
            IEFlightNavEvent nextNavEvent)
        {
            if (CruiseSequences != null)
                return CruiseSequences;

            CruiseSequences = new List<SingleEngineOpsSequence>();

            if (cruiseEvents == null || !cruiseEvents.Any())
                return CruiseSequences;

            for (var i = 0; i < cruiseEvents.Count; i++)
            {
                var navEvent = cruiseEvents[i];
                var sequence = new SingleEngineOpsSequence(
                    SingleEngineOpsSequenceType.None, 
                    navEvent.Position, 
                    navEvent.EntryTime, 
                    DateTime.MinValue);

                if (i < (cruiseEvents.Count - 1))
                {
                    sequence.ExitPosition = cruiseEvents[i + 1].Position;
                    sequence.ExitTime = cruiseEvents[i + 1].EntryTime;
                }

                sequence.Flightlevel = GetFlightlevelFromNavEvent(navEvent);
                CruiseSequences.Add(sequence);
            }

            if (nextNavEvent != null && CruiseSequences.Any())
            {
                CruiseSequences.Last().ExitPosition = nextNavEvent.Position;
                CruiseSequences.Last().ExitTime = nextNavEvent.EntryTime;
            }

            return CruiseSequences;
        }

        /// <summary>
        /// Event elevations are multiplied by 100 to give feet, so 350 becomes 35,000 ft. Values
        /// above 2000 throw, and a missing event or position gives zero.
        /// </summary>
        private ASLength GetFlightlevelFromNavEvent(IEFlightNavEvent navEvent)
        {
            if (navEvent == null || navEvent.Position == null)
                return ASLength.Zero;

            if (navEvent.Position.Elevation > 2000)
                throw new Exception(
                    "Nav event elevation out of range. Please check that the logic for nav events has not changed!!");

            return ASLength.Create(new Feet(), navEvent.Position.Elevation * 100);
        }

        /// <summary>
        /// Produces a single Descend sequence from the first descent event to the destination's
        /// reference position. It is timed from that event's entry to the last descent event's
        /// exit, and needs DestinationAirport to be set.
        /// </summary>
        private IEnumerable<SingleEngineOpsSequence> GenerateDescentSequences(
            List<IEFlightNavEvent> descentEvents)
        {
            if (DescentSequences != null)
                return DescentSequences;

            DescentSequences = new List<SingleEngineOpsSequence>();

            if (descentEvents == null || !descentEvents.Any())
                return DescentSequences;

            var first = descentEvents.First();
            var last = descentEvents.Last();

            var descentSequence = new SingleEngineOpsSequence(
                SingleEngineOpsSequenceType.Descend, 
                first.Position, 
                first.EntryTime, 
                last.ExitTime) { ExitPosition = DestinationAirport.ReferencePosition };

            DescentSequences.Add(descentSequence);

            return DescentSequences;
        }

        /// <summary>
        /// Set by Calculate before filtering. Used as fixed members of the filtered list, left out
        /// of candidate ranking, and used as the ends of the climb and descent sequences.
        /// </summary>
        public SingleEngineOpsAirport DepartureAirport { get; set; }
        public SingleEngineOpsAirport DestinationAirport { get; set; }

        /// <summary>
        /// Greedy coverage. Candidates other than departure and destination are ranked by how much
        /// route length their circle covers, longest first. Starting from departure and
        /// destination, each candidate's range is first adjusted for lower cruise legs. The
        /// candidate is added if its circle still touches the uncovered route, and the uncovered
        /// part shrinks accordingly. The loop stops once nothing is left uncovered, and
        /// TestRouteCoverage then drops airports that turn out not to be needed.
        /// </summary>
        private IEnumerable<SingleEngineOpsAirport> GetFilteredAirportList(
            IEnumerable<SingleEngineOpsAirport> airportList,
            SqlGeography routePath)
        {
            var sortedAirportList = airportList.Where(a => !IsDepartureOrDestinationAirport(a))
                .OrderByDescending(a => GetIntersectionLength(a, routePath)).ToList();

            var filteredAirportList = new List<SingleEngineOpsAirport>() { DepartureAirport, DestinationAirport };
            var routeNotCovered = GetRoutePathNotCovered(routePath, filteredAirportList);

            foreach (var airport in sortedAirportList)
            {
                if (IsRouteCovered(routeNotCovered, filteredAirportList))
                    break;

                AdjustAirportRange(airport);
                if (routeNotCovered.STIntersects(airport.SingleEngineRangeShape))
                {
                    filteredAirportList.Add(airport);
                    // The difference is taken from the already reduced path, so each step
                    // subtracts only from what is still uncovered.
                    routeNotCovered = GetRoutePathNotCovered(routeNotCovered, filteredAirportList);
                }
            }

            TestRouteCoverage(filteredAirportList, routePath);

            return filteredAirportList;
        }

        /// <summary>
        /// An airport's range assumes the level in BasedOnFlightlevel. If a cruise leg inside its
        /// circle is flown lower, the range is recomputed from the lowest such level and the circle
        /// is rebuilt in place. Example: a range based on 12,000 ft, a leg at 8,000 ft, an airport
        /// at 500 ft, a 1,000 ft margin and ratio 10. The range falls from 105,000 ft to 65,000 ft.
        /// </summary>
        private void AdjustAirportRange(SingleEngineOpsAirport singleEngineOpsAirport)
        {
            var cruiseSequencesWithinRange = GetCruiseSequencesWithinRange(singleEngineOpsAirport).ToList();

            var cruiseSequencesAboveAirportFlightLevel = cruiseSequencesWithinRange
                .Where(s => s.Flightlevel < singleEngineOpsAirport.BasedOnFlightlevel).ToList();

            if (!cruiseSequencesAboveAirportFlightLevel.Any())
                return;

            var lowestFlightlevel = cruiseSequencesAboveAirportFlightLevel.Min(s => s.Flightlevel);
            var ratio = GetGlideRatio(FlightSpec.Aircraft);
            var safetyMargin = GetSafetyMargin(FlightSpec.Aircraft);

            if (lowestFlightlevel < singleEngineOpsAirport.BasedOnFlightlevel)
            {
                AppendCalculationReport($"The range of the airport {singleEngineOpsAirport.Airport.Identifier} needs to be adjusted. Was based on: {singleEngineOpsAirport.BasedOnFlightlevel.In(new Feet())} feet, should be based on: {lowestFlightlevel.In(new Feet())} feet");
                var adjustedSingleEngineOpsAirport =
                    GetSingleEngineOpsAirport(singleEngineOpsAirport.Airport, lowestFlightlevel, ratio, safetyMargin);

                singleEngineOpsAirport.BasedOnFlightlevel = lowestFlightlevel;
                singleEngineOpsAirport.Range = adjustedSingleEngineOpsAirport.Range;
                singleEngineOpsAirport.SingleEngineRangeShape = GetSingleEngineRangeShape(singleEngineOpsAirport);
                AppendCalculationReport($"The range of the airport {singleEngineOpsAirport.Airport.Identifier} has been adjusted to: {singleEngineOpsAirport.Range.In(new NauticalMile())} NM, and RangeShape has been re-calculated");
            }
        }

        /// <summary>
        /// Uses the cached cruise sequences, generating them on the first call. Keeps only those
        /// whose line touches the airport's current circle.
        /// </summary>
        private IEnumerable<SingleEngineOpsSequence> GetCruiseSequencesWithinRange(
            SingleEngineOpsAirport singleEngineOpsAirport)
        {
            var retval = new List<SingleEngineOpsSequence>();
            if (CruiseEvents == null || !CruiseEvents.Any())
                return retval;

            var nextNavEvent = DescentEvents.FirstOrDefault();

            retval = GenerateCruiseSequences(CruiseEvents, nextNavEvent)
                .Where(e => IsSequenceWithinSingleEngineOpsRange(e, singleEngineOpsAirport)).ToList();

            return retval;
        }

        /// <summary>
        /// Compares against the circle already stored on the airport. In the filtering path,
        /// IsAirportWithinGlideRange has computed it earlier.
        /// </summary>
        private bool IsSequenceWithinSingleEngineOpsRange(
            ISingleEngineOpsSequence sequence,
            SingleEngineOpsAirport singleEngineOpsAirport)
        {
            if (sequence == null || singleEngineOpsAirport == null)
                return false;

            var sequenceShape = GetSequenceShape(sequence);
            if (sequenceShape == null)
                return false;

            return sequenceShape.STIntersects(singleEngineOpsAirport.SingleEngineRangeShape).Value;
        }

        /// <summary>
        /// Matching is by identifier, so any airport object carrying the departure or destination
        /// identifier counts as one of them.
        /// </summary>
        private bool IsDepartureOrDestinationAirport(SingleEngineOpsAirport singleEngineOpsAirport)
        {
            if (singleEngineOpsAirport == null || singleEngineOpsAirport.Airport == null)
                return false;

            if (DepartureAirport != null && DepartureAirport.Airport != null &&
                DepartureAirport.Airport.Identifier == singleEngineOpsAirport.Airport.Identifier)
                return true;

            if (DestinationAirport != null && DestinationAirport.Airport != null &&
                DestinationAirport.Airport.Identifier == singleEngineOpsAirport.Airport.Identifier)
                return true;

            return false;
        }

        /// <summary>
        /// Returns the part of the path outside every airport circle. A null path gives null, and
        /// an empty list gives the whole path.
        /// </summary>
        private SqlGeography GetRoutePathNotCovered(SqlGeography routePath, IReadOnlyList<SingleEngineOpsAirport> airportList)
        {
            if (routePath == null)
                return null;

            if (airportList == null || !airportList.Any())
                return routePath;

            var notCoveredPath = routePath.STDifference(GetShapeCollection(airportList));

            if (notCoveredPath.STIsValid() == false)
                notCoveredPath = notCoveredPath.MakeValid();

            return notCoveredPath;
        }

        /// <summary>
        /// True only when subtracting all circles leaves an empty geography. A null path or an
        /// empty list counts as not covered.
        /// </summary>
        private bool IsRouteCovered(SqlGeography routePath, IEnumerable<SingleEngineOpsAirport> airportList)
        {
            if (routePath == null || airportList == null || !airportList.Any())
                return false;

            var notCoveredPath = GetRoutePathNotCovered(routePath, airportList.ToList());

            if (notCoveredPath == null)
                return false;

            return notCoveredPath.STIsEmpty().Value;
        }

        /// <summary>
        /// Length of the route inside the airport's circle; for geography this is measured in
        /// meters. The circle is computed and stored first if missing.
        /// </summary>
        private double GetIntersectionLength(SingleEngineOpsAirport airport, SqlGeography routePath)
        {
            if (airport.SingleEngineRangeShape == null)
                airport.SingleEngineRangeShape = GetSingleEngineRangeShape(airport);

            return GetIntersection(airport.SingleEngineRangeShape, routePath).STLength().Value;
        }

        private SqlGeography GetIntersection(SqlGeography singleEngineRangeShape, SqlGeography routePath)
        {
            var retval = singleEngineRangeShape.STIntersection(routePath);

            if (retval.STIsValid() == false)
                retval = retval.MakeValid();

            return retval;
        }

        /// <summary>
        /// Gives null when the route is unresolved or has no route elements. Calculate reports that
        /// as a missing route path.
        /// </summary>
        private SqlGeography GetSpatialPath(EFlightRoute flightRoute)
        {
            if (flightRoute == null ||
                flightRoute.ResolvedAtcRoute == null ||
                flightRoute.ResolvedAtcRoute.Route == null ||
                !flightRoute.ResolvedAtcRoute.Route.Any())
                return null;

            return flightRoute.ResolvedAtcRoute.GetSpatialPath();
        }

        private int GetGlideRatio(IEAircraft aircraft)
        {
            if (aircraft == null)
                return int.MinValue;

            return aircraft.SingleEngineOpsGlideRatio;
        }

        /// <summary>
        /// The aircraft is not consulted; every call returns DefaultSafetyMargin.
        /// </summary>
        private ASLength GetSafetyMargin(IEAircraft aircraft)
        {
            return DefaultSafetyMargin;
        }

        /// <summary>
        /// Lazy query. Each adequate airport gets a range from the given level, multiplied by 100
        /// into feet, and is kept only if its circle touches the route. Nothing is computed until
        /// the result is enumerated.
        /// </summary>
        private IEnumerable<SingleEngineOpsAirport> GetAirportsWithinGlideRange(
            IEnumerable<IAirport> adequateAirports,
            int flightlevel,
            SqlGeography routepath,
            int glideRatio,
            ASLength safetyMargin)
        {
            var flightlevelInFeet = ASLength.Create(new Feet(), flightlevel * 100);
            return adequateAirports.Select(a => GetSingleEngineOpsAirport(a, flightlevelInFeet, glideRatio, safetyMargin))
                .Where(a => IsAirportWithinGlideRange(a, routepath));
        }

        /// <summary>
        /// The airport object records its range together with the level and margin it came from.
        /// AdjustAirportRange later compares against that level.
        /// </summary>
        private SingleEngineOpsAirport GetSingleEngineOpsAirport(
            IAirport airport,
            ASLength flightlevel,
            int glideRatio,
            ASLength safetyMargin)
        {
            var rangeInNauticalMile = CalculateSingleEngineOpsRange(flightlevel, airport, glideRatio, safetyMargin);
            return new SingleEngineOpsAirport(airport, rangeInNauticalMile, flightlevel, safetyMargin);
        }

        /// <summary>
        /// Builds and stores the circle on the airport when it is missing, so later steps reuse it.
        /// </summary>
        private bool IsAirportWithinGlideRange(SingleEngineOpsAirport airport, SqlGeography routepath)
        {
            if (airport == null || routepath == null)
                return false;

            if (airport.SingleEngineRangeShape == null)
                airport.SingleEngineRangeShape = GetSingleEngineRangeShape(airport);

            return airport.SingleEngineRangeShape.STIntersects(routepath).Value;
        }

        /// <summary>
        /// Buffers the airport point in SRID 4326 by the range converted to meters, which gives a
        /// circle on the earth's surface. SqlGeography.Point takes latitude first.
        /// </summary>
        static SqlGeography GetSingleEngineRangeShape(ISingleEngineOpsAirport airport)
        {
            var airportGeography = SqlGeography.Point(airport.Latitude, airport.Longitude, 4326);

            if (airportGeography.STIsValid() == false)
                airportGeography = airportGeography.MakeValid();

            var airportCircleShape = airportGeography.STBuffer(airport.Range.In(new Meter()));

            if (airportCircleShape.STIsValid() == false)
                airportCircleShape = airportCircleShape.MakeValid();

            return airportCircleShape;
        }

        /// <summary>
        /// The glide range is the height above airport elevation plus margin, times the glide
        /// ratio, with airport elevation read as feet. Example: a 10,000 ft level, 500 ft
        /// elevation, 1,000 ft margin and ratio 10 give 8,500 × 10 = 85,000 ft, about 14 NM. A
        /// level below elevation plus margin gives a negative range.
        /// </summary>
        private ASLength CalculateSingleEngineOpsRange(
            ASLength flightLevel,
            IAirport airport,
            int glideRatio,
            ASLength safetyMargin)
        {
            var airportElevation = ASLength.Create(new Feet(), airport.AirportElevation) + safetyMargin;
            var range = (flightLevel - airportElevation) * glideRatio;

            return range;
        }

        /// <summary>
        /// Single-engine handling is decided by the aircraft's ShouldPrintSingleEngineOpsReport
        /// flag; the aircraft must not be null.
        /// </summary>
        bool IsAircraftSingleEngine(IEAircraft aircraft)
        {
            return aircraft.ShouldPrintSingleEngineOpsReport;
        }
    }
}
