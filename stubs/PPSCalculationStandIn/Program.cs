// Stand-in for the PPS calculation program (PPS.exe in the "PPS Console" program folder), the outside
// flight-calculation console that 036's FPPSProcess launches; it can't be had here. It follows the
// process's protocol: started with the UTF-16 start file (PPSWin_unicode.Ini, "key;value" lines) on its
// command line, it waits for Signal.win in the start file's InputDataDir, reads the command in Action.win
// there (UTF-16, "key;value" lines: Action;<IsAlive|CalculateFlight|RecalculateFlight|CalculateRoutes>,
// OutputDataDir;<folder>, InputDataFile;<FLT file>, one per route for CalculateRoutes), deletes
// Signal.win, writes its output files into OutputDataDir and then Signal.dos there. Where named
// semaphores s1Name/s2Name can be opened, s2 takes the place of Signal.win and s1 is released when done.
// The calculation is a plain one from the flight it was given: distance along the FLT's route points
// (great circle), time from the given true air speed, fuel from a fixed rate.
// It stops when the host's alive mutex (PPSSharedMutexName) is released, or, where that mutex can't be
// opened (Mono keeps named mutexes inside one process), when the process that started it has ended.
//
// Start (as FPPSProcess starts it): mono PPS.exe <PPSWin_unicode.Ini>
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;

namespace PPSCalculationStandIn
{
    /// <summary>
    /// Main reads the start file, starts a background thread that watches the host, and then loops
    /// without ever returning, so the process ends only when that thread calls Environment.Exit or
    /// the process is killed. Each signal runs HandleAction, which reads Action.win and sends the
    /// command to its handler. All three calculating handlers use Fly's great-circle legs for their
    /// output. An exception inside a handler is written to Error.dos, and Signal.dos is still
    /// written after it. A missing Action.win or OutputDataDir gets no answer file at all.
    /// </summary>
    internal static class Program
    {
        private const double DefaultTrueAirSpeed = 450;    // kt, when the flight gives no speed
        private const double FuelFlow = 5000;              // lb/h, every phase
        private const double FinalReserveMinutes = 30;
        private const double ContingencyPart = 0.05;
        private const double EarthRadius = 3440.065;       // NM
        private const string SequenceVersion = "PPS 11.0.0.0";

        private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        private static readonly Encoding OutputEncoding = Encoding.GetEncoding("iso-8859-1");

        private static int Main(string[] args)
        {
            // The start file comes unquoted on the command line, and its path has spaces ("Input Data"):
            // the whole command line is the path.
            string startFile = string.Join(" ", args);
            if (!File.Exists(startFile))
            {
                Console.Error.WriteLine("Usage: PPS.exe <start file>");
                return 1;
            }
            var ini = ReadKeyValues(File.ReadAllLines(startFile));
            string inputDir = Get(ini, "InputDataDir");
            if (string.IsNullOrEmpty(inputDir))
            {
                Console.Error.WriteLine("The start file names no InputDataDir.");
                return 1;
            }
            WatchHost(Get(ini, "PPSSharedMutexName"));

            Semaphore signal = OpenSemaphore(Get(ini, "s2Name"));
            Semaphore done = OpenSemaphore(Get(ini, "s1Name"));
            bool semaphores = signal != null && done != null;
            string signalFile = Path.Combine(inputDir, "Signal.win");
            while (true)
            {
                if (semaphores ? signal.WaitOne(200) : TakeSignalFile(signalFile))
                {
                    HandleAction(inputDir);
                    if (semaphores)
                    {
                        done.Release();
                    }
                }
                else if (!semaphores)
                {
                    Thread.Sleep(100);
                }
            }
        }

        private static bool TakeSignalFile(string signalFile)
        {
            if (!File.Exists(signalFile))
            {
                return false;
            }
            try
            {
                File.Delete(signalFile);
                return true;
            }
            catch (IOException)
            {
                return false;   // still being written: next round
            }
        }

        private static Semaphore OpenSemaphore(string name)
        {
            if (string.IsNullOrEmpty(name))
            {
                return null;
            }
            try
            {
                return Semaphore.OpenExisting(name);
            }
            catch (Exception)
            {
                return null;
            }
        }

        private static void WatchHost(string mutexName)
        {
            Mutex alive = null;
            try
            {
                alive = string.IsNullOrEmpty(mutexName) ? null : Mutex.OpenExisting(mutexName);
            }
            catch (Exception)
            {
            }
            int parent = alive == null ? ParentProcessId() : 0;
            new Thread(() =>
            {
                if (alive != null)
                {
                    try
                    {
                        alive.WaitOne();   // the host holds it while it needs this process
                    }
                    catch (AbandonedMutexException)
                    {
                    }
                    Environment.Exit(0);
                }
                while (parent > 0)
                {
                    // Mono can't wait for a process it did not start, so the parent is looked for.
                    Thread.Sleep(500);
                    try
                    {
                        System.Diagnostics.Process.GetProcessById(parent).Dispose();
                    }
                    catch (ArgumentException)
                    {
                        Environment.Exit(0);
                    }
                }
            }) { IsBackground = true }.Start();
        }

        private static int ParentProcessId()
        {
            // Linux: the fourth field of /proc/self/stat, after the command name in parentheses.
            try
            {
                string stat = File.ReadAllText("/proc/self/stat");
                string[] fields = stat.Substring(stat.LastIndexOf(')') + 2).Split(' ');
                return int.Parse(fields[1], Inv);
            }
            catch (Exception)
            {
                return 0;
            }
        }

        private static void HandleAction(string inputDir)
        {
            string[] lines;
            try
            {
                lines = File.ReadAllLines(Path.Combine(inputDir, "Action.win"));
            }
            catch (IOException)
            {
                return;   // no command to answer
            }
            var action = ReadKeyValues(lines);
            string outputDir = Get(action, "OutputDataDir");
            if (string.IsNullOrEmpty(outputDir))
            {
                return;   // no folder to answer in
            }
            Directory.CreateDirectory(outputDir);
            try
            {
                string name = Get(action, "Action") ?? "";
                var inputFiles = lines.Where(l => l.StartsWith("InputDataFile;", StringComparison.OrdinalIgnoreCase))
                                      .Select(l => InputPath(inputDir, l.Substring(l.IndexOf(';') + 1).Trim())).ToList();
                switch (name.Trim().ToUpperInvariant())
                {
                    case "ISALIVE":
                        File.WriteAllText(Path.Combine(outputDir, "Alive.dos"), DateTime.Now.ToString("yyyyMMddHHmmss", Inv));
                        break;
                    case "CALCULATEFLIGHT":
                    case "RECALCULATEFLIGHT":
                        if (inputFiles.Count == 0)
                        {
                            inputFiles.Add(InputPath(inputDir, "Flight.flt"));
                        }
                        CalculateFlight(new Flight(File.ReadAllLines(inputFiles[0])), action, outputDir);
                        break;
                    case "CALCULATEROUTES":
                        CalculateRoutes(inputFiles.Select(f => new Flight(File.ReadAllLines(f))).ToList(), action, outputDir);
                        break;
                    default:
                        throw new InvalidOperationException("Unknown action '" + name + "'");
                }
            }
            catch (Exception e)
            {
                File.WriteAllText(Path.Combine(outputDir, "Error.dos"), e.Message, OutputEncoding);
            }
            File.WriteAllText(Path.Combine(outputDir, "Signal.dos"), DateTime.Now.ToString("yyyyMMddHHmmss", Inv));
        }

        private static string InputPath(string inputDir, string file)
        {
            return Path.IsPathRooted(file) ? file : Path.Combine(inputDir, file);
        }

        #region Calculation

        private sealed class RoutePoint
        {
            public string Ident, Name, Fir, Airway;
            public double Lat, Lon, LegDistance, AccDistance, Course;
        }

        private sealed class Leg
        {
            public List<RoutePoint> Points;
            public double Distance, Minutes, Fuel;
        }

        private static Leg Fly(List<RoutePoint> points, double trueAirSpeed)
        {
            double acc = 0;
            for (int i = 0; i < points.Count; i++)
            {
                var p = points[i];
                if (i > 0)
                {
                    var from = points[i - 1];
                    p.LegDistance = GreatCircle(from, p);
                    p.Course = Course(from, p);
                }
                acc += p.LegDistance;
                p.AccDistance = acc;
            }
            double minutes = acc / trueAirSpeed * 60;
            return new Leg { Points = points, Distance = acc, Minutes = minutes, Fuel = minutes / 60 * FuelFlow };
        }

        private static double GreatCircle(RoutePoint a, RoutePoint b)
        {
            double la1 = Rad(a.Lat), la2 = Rad(b.Lat), dLa = la2 - la1, dLo = Rad(b.Lon - a.Lon);
            double h = Math.Sin(dLa / 2) * Math.Sin(dLa / 2) + Math.Cos(la1) * Math.Cos(la2) * Math.Sin(dLo / 2) * Math.Sin(dLo / 2);
            return 2 * EarthRadius * Math.Asin(Math.Min(1, Math.Sqrt(h)));
        }

        private static double Course(RoutePoint a, RoutePoint b)
        {
            double la1 = Rad(a.Lat), la2 = Rad(b.Lat), dLo = Rad(b.Lon - a.Lon);
            double y = Math.Sin(dLo) * Math.Cos(la2);
            double x = Math.Cos(la1) * Math.Sin(la2) - Math.Sin(la1) * Math.Cos(la2) * Math.Cos(dLo);
            return (Math.Atan2(y, x) * 180 / Math.PI + 360) % 360;
        }

        private static double Rad(double degrees)
        {
            return degrees * Math.PI / 180;
        }

        private static void CalculateFlight(Flight flight, Dictionary<string, string> action, string outputDir)
        {
            if (flight.Route.Count < 2)
            {
                throw new InvalidOperationException("The flight has fewer than two route points (section STARTCOMPLETEROUTEPATH)");
            }
            double tas = flight.TrueAirSpeed;
            Leg dest = Fly(flight.Route, tas);
            Leg alt1 = flight.Alt1Route.Count > 1 ? Fly(flight.Alt1Route, tas) : null;
            Leg alt2 = flight.Alt2Route.Count > 1 ? Fly(flight.Alt2Route, tas) : null;
            Leg dalt = flight.DaltRoute.Count > 1 ? Fly(flight.DaltRoute, tas) : null;

            double taxiFuel = flight.Number("TAXIFUEL"), taxiMinutes = flight.Number("TAXITIME");
            double contingency = dest.Fuel * ContingencyPart;
            double finalReserve = FinalReserveMinutes / 60 * FuelFlow;
            double altFuel = alt1 == null ? 0 : alt1.Fuel;
            double minRequired = taxiFuel + dest.Fuel + contingency + altFuel + finalReserve;
            double actual = flight.Number("FUEL") > 0 ? flight.Number("FUEL") : minRequired;
            double extra = Math.Max(0, actual - minRequired);

            // CR LF line ends, as the Windows program writes its main log
            var log = new StringBuilder();
            void Line(string text) => log.Append(text).Append("\r\n");
            Line("<MAINLOG>");
            Line("FLIGHT LOG");
            void Code(string code, string value) => Line("@@" + code + (string.IsNullOrEmpty(value) ? "" : " " + value));
            string Fuel(double lb) => Math.Round(lb).ToString("0000", Inv);
            string Dist(Leg leg) => (leg == null ? 0 : Math.Round(leg.Distance)).ToString("0000", Inv);
            string Time(double minutes) => TimeSpan.FromMinutes(Math.Max(0, Math.Round(minutes))).ToString("hhmm", Inv);

            Code("CBFLGHTLOG", "PPS");
            Code("PPSNAME", flight.Value("CBUSER"));
            Code("FLT", flight.Value("FLT"));
            Code("FLTID", flight.Value("FLT"));
            Code("UNIQUE", flight.Value("UNIQUEID"));
            Code("UNIQUEID", flight.Value("UNIQUEID"));
            Code("DEP", flight.Value("DEP"));
            Code("DEST", flight.Value("DEST"));
            Code("STD", flight.Value("STD"));
            Code("ACFT", flight.Value("ACFT"));
            Code("WU", "LBS");
            Code("DISTDEST", Dist(dest));
            Code("DISTALT1", Dist(alt1));
            Code("DISTALT2", Dist(alt2));
            Code("DISTDALT", Dist(dalt));
            Code("TIMEDEST", Time(dest.Minutes));
            Code("TIMEALT1", Time(alt1 == null ? 0 : alt1.Minutes));
            Code("TIMEALT2", Time(alt2 == null ? 0 : alt2.Minutes));
            Code("TIMEDALT", Time(dalt == null ? 0 : dalt.Minutes));
            Code("TIMETAXI", Time(taxiMinutes));
            Code("TIMECONT", Time(dest.Minutes * ContingencyPart));
            Code("TIMEFINAL", Time(FinalReserveMinutes));
            Code("TIMEEXTRA", Time(extra / FuelFlow * 60));
            Code("TIMEMIN", Time((minRequired - taxiFuel) / FuelFlow * 60));
            Code("TIMEACT", Time((actual - taxiFuel) / FuelFlow * 60));
            Code("FUELDEST", Fuel(dest.Fuel));
            Code("FUELTAXI", Fuel(taxiFuel));
            Code("FUELCONT", Fuel(contingency));
            Code("FUELALT1", Fuel(altFuel));
            Code("FUELALT2", Fuel(alt2 == null ? 0 : alt2.Fuel));
            Code("FUELDALT", Fuel(dalt == null ? 0 : dalt.Fuel));
            Code("FINALRESERVE", Fuel(finalReserve));
            Code("FUELEXTRA", Fuel(extra));
            Code("FUELCOMP", Fuel(0));
            Code("QZHOLDINGFUEL", Fuel(0));
            Code("DESTMINFUEL", Fuel(minRequired));
            Code("DESTMAXFUEL", Fuel(actual));
            Code("ACTFUEL", Fuel(actual));
            Code("FUELLDG", Fuel(actual - taxiFuel - dest.Fuel));
            Code("ATCID", flight.Value("ATCCALLSIGN") ?? flight.Value("FLT"));
            Code("ATCDEP", flight.Value("DEP"));
            Code("ATCDEST", flight.Value("DEST"));
            Code("ATCALT1", flight.Value("ALT"));
            Code("ATCALT2", flight.Value("ALT2"));
            Code("ATCSPEED", "N" + Math.Round(tas).ToString("0000", Inv));
            Code("ATCFL", "F" + flight.FlightLevel.ToString("000", Inv));
            Code("ATCEET", Time(dest.Minutes));
            Code("ATCEET2", string.Join(" ", dest.Points.Where((p, i) => i > 0 && p.Fir != dest.Points[i - 1].Fir && !string.IsNullOrEmpty(p.Fir))
                                                     .Select(p => p.Fir + Time(p.AccDistance / tas * 60))));
            // the FIRs the route crosses, and its adequate airports: the stand-in knows none but the flight's own
            Code("NFIR", string.Concat(dest.Points.Select(p => p.Fir).Where(f => !string.IsNullOrEmpty(f)).Distinct()));
            Code("ADEQUATE", flight.Value("DEP") + flight.Value("DEST"));
            Code("ATCENDU", Time((actual - taxiFuel) / FuelFlow * 60));
            Code("ROUTEKEY", string.Join("-", dest.Points.Select(p => p.Ident)));
            Code("AVERAGEWIND", "0");
            Code("GL", "GL: 0000");
            Code("DESTGL", "0");
            Code("CLIMB", "CLIMB: 0 NM IN 0:00 HRS");
            Code("DESCENT", "DESCENT: 0 NM IN 0:00 HRS");
            Code("PPSEXEVERSION", SequenceVersion.Substring(4));
            Line("@@STARTROUTE");
            Line(flight.Value("ATC") ?? "DCT");
            Line("@@ENDROUTE");
            Line("@@STARTWAYPOINTS");
            // one waypoint a line in the field order 036 reads (MainlogWaypoint): index, ident, FL, wind direction,
            // velocity and correction, leg minutes, 2 fields, leg distance, 1 field, info, lat, lon, variation,
            // accumulated distance and minutes, 1 field, TAS, GS, fuel flow, 2 fields, temperature, remaining fuel
            for (int i = 0; i < dest.Points.Count; i++)
            {
                var p = dest.Points[i];
                double accMinutes = p.AccDistance / tas * 60;
                Line(string.Join(";", i.ToString(Inv), p.Ident, flight.FlightLevel.ToString(Inv), "0", "0", "0", R(p.LegDistance / tas * 60),
                    "", "", R(p.LegDistance), "", p.Fir, F(p.Lat), F(p.Lon), "0", R(p.AccDistance), R(accMinutes), "", R(tas), R(tas),
                    R(FuelFlow), "", "", "", R(actual - taxiFuel - accMinutes / 60 * FuelFlow)));
            }
            Line("@@ENDWAYPOINTS");
            // the printed flight log (the PDF text): the flight, its fuel and one line a waypoint
            Line("@@STARTPDF");
            Line("FLIGHT LOG " + (flight.Value("ATCCALLSIGN") ?? flight.Value("FLT")) + " " + flight.Value("DEP") + "-" + flight.Value("DEST"));
            Line("TRIP FUEL " + Fuel(dest.Fuel) + "  TIME " + Time(dest.Minutes) + "  DIST " + Dist(dest));
            Line("MIN REQ " + Fuel(minRequired) + "  ACTUAL " + Fuel(actual) + "  SIGNOFF *SIGNOFFDAYTIME");
            foreach (var p in dest.Points)
            {
                Line(p.Ident.PadRight(8) + R(p.AccDistance).PadLeft(6) + Time(p.AccDistance / tas * 60).PadLeft(6));
            }
            Line("@@ENDPDF");
            Line("@@STARTFLT");
            foreach (var line in flight.Lines.Where(l => l.Trim().Length > 0))
            {
                Line(line);
            }
            Line("@@ENDFLT");
            Line("<\\MAINLOG>");

            File.WriteAllText(Path.Combine(outputDir, FileName(action, "MainLogFile", "Mainlog.pps")), log.ToString(), OutputEncoding);
            File.WriteAllText(Path.Combine(outputDir, "Route.pps"), RouteFile(dest, flight, actual - taxiFuel), OutputEncoding);
            // recalculation file, layout VER002 of 005's RecalcRoute: ATC ident, PPS name, aircraft, route, FL, fuel, pax,
            // STD, route distance, the other 24 header values 0; then the four airport lines and the ten ATC value pairs
            File.WriteAllText(Path.Combine(outputDir, "Recalc.pps"), string.Join(",", "VER002", flight.Value("ATCCALLSIGN") ?? flight.Value("FLT"),
                flight.Value("CBUSER"), flight.Value("ACFT"), flight.Value("DEP") + " " + flight.Value("DEST"), flight.FlightLevel.ToString(Inv),
                R(actual), "0", flight.Value("STD"), R(dest.Distance)) + string.Concat(Enumerable.Repeat(",0", 24))
                + string.Concat(Enumerable.Repeat("\r\n0,0,X,0,0,0,0,0", 4)) + string.Concat(Enumerable.Repeat("\r\n\"\"", 20)) + "\r\n", OutputEncoding);
            File.WriteAllText(Path.Combine(outputDir, FileName(action, "DestinationFlightLogFile", "Destination.pps")),
                              SequenceFile("DESTINATION", dest, flight, true), OutputEncoding);
            if (alt1 != null)
            {
                File.WriteAllText(Path.Combine(outputDir, FileName(action, "Alternate1FlightLogFile", "Alternate1.pps")),
                                  SequenceFile("ALTERNATE", alt1, flight, false), OutputEncoding);
            }
            if (alt2 != null)
            {
                File.WriteAllText(Path.Combine(outputDir, FileName(action, "Alternate2FlightLogFile", "Alternate2.pps")),
                                  SequenceFile("ALTERNATE", alt2, flight, false), OutputEncoding);
            }
        }

        private static string FileName(Dictionary<string, string> action, string key, string fallback)
        {
            string name = Get(action, key);
            return string.IsNullOrEmpty(name) ? fallback : name;
        }

        // Route file, layout VER003 of 005's RecalcRoute: one line a point, 29 fields.
        private static string RouteFile(Leg leg, Flight flight, double fuelAfterTaxi)
        {
            var text = new StringBuilder("VER003\r\n");
            double tas = flight.TrueAirSpeed;
            for (int i = 0; i < leg.Points.Count; i++)
            {
                var p = leg.Points[i];
                double legMinutes = p.LegDistance / tas * 60, accMinutes = p.AccDistance / tas * 60;
                double burnt = accMinutes / 60 * FuelFlow;
                bool cruise = i > 0 && i < leg.Points.Count - 1;
                text.Append(string.Join(",",
                    (i + 1).ToString(Inv), Quote(p.Ident), (cruise ? flight.FlightLevel : 0).ToString(Inv), "0", "0", "0",
                    R(legMinutes), F(legMinutes / 60 * FuelFlow), R(p.Course), R(p.LegDistance), "0", Quote(p.Airway),
                    F(p.Lat), F(p.Lon), "0", R(p.AccDistance), R(accMinutes), R(p.Course), F(tas), R(tas),
                    F(FuelFlow), F(leg.Fuel - burnt), F(FuelFlow), "0", R(fuelAfterTaxi - burnt),
                    R(leg.Distance - p.AccDistance), F(leg.Minutes - accMinutes), "0", "0"));
                text.Append("\r\n");
            }
            return text.ToString();
        }

        // Flight sequence file: "<type>;PPS <version>" and one line a state, 41 ';'-separated fields
        // as 036's FFlightLogElementData reads them. State ids as 036's sequence parser reads them (069's
        // FlightPhaseCode): 0 ramp, 1 take-off, 2 climb, 3 cruise, 6 descent, 8 landing, 9 on block; fuel burnt and fuel
        // still needed to the end of the leg in lb.
        private static string SequenceFile(string type, Leg leg, Flight flight, bool fromRamp)
        {
            var text = new StringBuilder(type + ";" + SequenceVersion + "\n");
            int index = 0;
            double tas = flight.TrueAirSpeed;
            // taxi time as given, else from the taxi fuel at the fuel flow; take-off and landing take a minute each
            double taxi = fromRamp ? Math.Max(1, flight.Number("TAXITIME") > 0 ? flight.Number("TAXITIME") : flight.Number("TAXIFUEL") / FuelFlow * 60) : 0;
            double airborne = taxi + (fromRamp ? 1 : 0);
            void State(int state, RoutePoint p, int flightLevel, double minutes)
            {
                double burnt = minutes / 60 * FuelFlow;
                var f = new string[41];
                for (int i = 0; i < f.Length; i++)
                {
                    f[i] = "0";
                }
                f[0] = (index++).ToString(Inv); f[1] = state.ToString(Inv); f[2] = F(minutes); f[3] = F(burnt);
                f[4] = p.Ident; f[5] = F(p.Lat); f[6] = F(p.Lon); f[10] = p.Name; f[11] = p.Fir; f[12] = p.Fir; f[13] = p.Fir;
                f[14] = flightLevel.ToString(Inv); f[15] = p.Airway; f[16] = ""; f[17] = ""; f[18] = ""; f[19] = ""; f[20] = "";
                f[21] = F(p.Course); f[22] = F(p.AccDistance); f[31] = R(tas); f[32] = R(tas); f[33] = R(p.AccDistance);
                f[34] = R(p.Course); f[35] = R(p.Course); f[36] = R(p.Course); f[37] = R(p.Course);
                f[38] = F(FuelFlow); f[39] = F(Math.Max(0, leg.Fuel - burnt)); f[40] = "0";
                text.Append(string.Join(";", f)).Append('\n');
            }
            var first = leg.Points[0];
            var last = leg.Points[leg.Points.Count - 1];
            if (fromRamp)
            {
                State(0, first, 0, 0);
                State(1, first, 0, taxi);
            }
            State(2, first, 0, airborne);
            for (int i = 1; i < leg.Points.Count - 1; i++)
            {
                State(3, leg.Points[i], flight.FlightLevel, airborne + leg.Points[i].AccDistance / tas * 60);
            }
            double arrival = airborne + leg.Minutes;
            State(6, last, 0, arrival);
            State(8, last, 0, arrival + 1);
            State(9, last, 0, arrival + 1 + taxi);
            return text.ToString();
        }

        // Route compare file as 036's MRouteCalculationParser reads it; one result a route, in input order.
        private static void CalculateRoutes(List<Flight> routes, Dictionary<string, string> action, string outputDir)
        {
            var text = new StringBuilder();
            text.Append("FUELUNIT;LBS\r\n");
            string currency = routes.Select(r => r.Value("FUELPRICECURRENCY")).FirstOrDefault(c => c == "EUR") ?? "USD";
            text.Append("CURRENCY;" + currency + "\r\n");
            text.Append("RESULTS;");
            for (int i = 0; i < routes.Count; i++)
            {
                var route = routes[i];
                if (route.Route.Count < 2)
                {
                    throw new InvalidOperationException("Route " + (i + 1) + " has fewer than two route points");
                }
                Leg leg = Fly(route.Route, route.TrueAirSpeed);
                double fuelPrice = route.Number("FUELPRICE");
                text.Append("\r\n").Append(string.Join(";", (i + 1).ToString(Inv), R(leg.Minutes), "0", R(leg.Fuel), R(leg.Fuel * fuelPrice), "0"));
            }
            File.WriteAllText(Path.Combine(outputDir, FileName(action, "RouteCompareFile", "RouteCompare.pps")), text.ToString(), OutputEncoding);
        }

        private static string F(double value)
        {
            return Math.Round(value, 4).ToString(Inv);
        }

        private static string R(double value)
        {
            return Math.Round(value).ToString(Inv);
        }

        private static string Quote(string text)
        {
            return "\"" + (text ?? "") + "\"";
        }

        #endregion

        #region Input

        /// <summary>The FLT file the calculation is given: "KEY;value" lines and START.../END... sections.</summary>
        private sealed class Flight
        {
            public readonly string[] Lines;
            private readonly Dictionary<string, string> m_Values;
            public readonly List<RoutePoint> Route, Alt1Route, Alt2Route, DaltRoute;

            public Flight(string[] lines)
            {
                Lines = lines;
                m_Values = ReadKeyValues(lines);
                Route = Points("COMPLETEROUTEPATH");
                Alt1Route = Points("COMPLETEROUTEPATHALT1");
                Alt2Route = Points("COMPLETEROUTEPATHALT2");
                DaltRoute = Points("COMPLETEROUTEPATHDALT");
            }

            public string Value(string key)
            {
                return Get(m_Values, key);
            }

            public double Number(string key)
            {
                double value;
                return double.TryParse(Value(key), NumberStyles.Float, Inv, out value) ? value : 0;
            }

            public double TrueAirSpeed
            {
                get { return Number("FBOTRUEAIRSPEED") > 0 ? Number("FBOTRUEAIRSPEED") : DefaultTrueAirSpeed; }
            }

            public int FlightLevel
            {
                get { return (int)Number("FL"); }
            }

            // Point lines: the fields of an FLTRoutePoint in its order (Id;PointType;CruiseTable;Identifier;
            // Latitude;Longitude;Name;FIR;AirwayIdentifier;ConnectionType;Flightlevel;...), degrees with '.'.
            private List<RoutePoint> Points(string section)
            {
                var points = new List<RoutePoint>();
                bool inside = false;
                foreach (var raw in Lines)
                {
                    string line = raw.Trim();
                    string marker = line.TrimEnd(';');
                    if (marker.Equals("START" + section, StringComparison.OrdinalIgnoreCase))
                    {
                        inside = true;
                    }
                    else if (marker.Equals("END" + section, StringComparison.OrdinalIgnoreCase))
                    {
                        inside = false;
                    }
                    else if (inside && line.Length > 0)
                    {
                        string[] f = line.Split(';');
                        double lat, lon;
                        if (f.Length > 8 && double.TryParse(f[4], NumberStyles.Float, Inv, out lat) && double.TryParse(f[5], NumberStyles.Float, Inv, out lon))
                        {
                            points.Add(new RoutePoint { Ident = f[3], Lat = lat, Lon = lon, Name = f[6], Fir = f[7], Airway = f[8] });
                        }
                    }
                }
                return points;
            }
        }

        private static Dictionary<string, string> ReadKeyValues(IEnumerable<string> lines)
        {
            var values = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            foreach (var line in lines)
            {
                int split = line.IndexOf(';');
                if (split > 0)
                {
                    string key = line.Substring(0, split).Trim();
                    if (!values.ContainsKey(key))
                    {
                        values[key] = line.Substring(split + 1).Trim();
                    }
                }
            }
            return values;
        }

        private static string Get(Dictionary<string, string> values, string key)
        {
            string value;
            return values.TryGetValue(key, out value) ? value : null;
        }

        #endregion
    }
}
