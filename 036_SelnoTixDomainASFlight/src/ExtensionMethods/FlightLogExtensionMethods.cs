namespace SelnoTix.Domain.ASFlight.ExtensionMethods
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text;
    using SelnoTix.Domain.ASFlight.FlightLog;
    using SelnoTix.Domain.ASFlight.FlightSpecification;
    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
    using SelnoTix.Domain.Crew.Entity;
    using SelnoTix.Utility.ASUnits;
    using SelnoTix.Utility.ASUnits.Length;
    using SelnoTix.Utility.ASUnits.Time;
    using System.Globalization;
    using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
    using SelnoTix.Domain.ASFlight.Entity.FlightLog;

    /// <summary>
    /// Provides extension methods for working with flight logs, including ATC plan generation,
    /// formatting routes, calculating crew/pilot details, and constructing sequences of flight events.
    /// </summary>
    public static class FlightLogExtensionMethods
    {
        /// <summary>
        /// Generates an abbreviated version of the ATC flight plan (FPL) string from the given flight log.
        /// Optionally includes supplementary information such as survival gear, dinghies, colors, and emergency equipment.
        /// </summary>
        /// <param name="flightLog">Flight log that contains flight data used to generate the ATC plan.</param>
        /// <param name="includeSuplementaryInfo">If true, includes optional supplementary ATC section (survival, jackets, dinghies, etc.).</param>
        /// <returns>A string representing the abbreviated ATC flight plan.</returns>
        public static string GenerateShortATC(this IFlightLog flightLog, bool includeSuplementaryInfo)
        {
            // Without a parent specification or aircraft there is nothing to file, so an empty
            // string is returned rather than a partial message.
            if (flightLog?.Parrent == null || flightLog.Parrent.Aircraft == null)
            {
                return "";
            }

            IEFlightSpecification flightSpecification = flightLog.Parrent;
            IEAircraft aircraft = flightSpecification.Aircraft;
            string atcCallsign = flightSpecification.ATCCallsign;
            // The cast can yield null when the specification is another implementation; flight
            // rules and other information then stay empty.
            EFlightSpecification fs = flightSpecification as EFlightSpecification;
            string flightRules = string.Empty;
            if (fs != null)
            {
                flightRules = FlightLogExtensionMethods.GetShortFlightRules(fs.FlightRules);
            }

            string typeOfFlight = flightSpecification.ATCTypeOfFlight.ShortDescription;
            // A single aircraft leaves the count out; formations get two digits, e.g. 3 becomes
            // "03".
            string numberOfAircrafts = flightSpecification.NumberOfAircrafts <= 1 ? "" : flightSpecification.NumberOfAircrafts.ToString("D2");
            string aircraftTypeDesignator = aircraft.Type.ICAOId;
            string aircraftEquipmentDesignator = aircraft.ATCInfo.WakeTurbulenceCategory;
            string capabilities = aircraft.ATCInfo.Equipment;
            string ssrTransponderCode = aircraft.ATCInfo.SSR;
            string depAirportDesignator = flightSpecification.DepartureAirport.Identifier;
            // The ZZZZ flags override the airport identifier so the real location can be described
            // in other information instead.
            if (flightSpecification.ShouldZZZZBeUsedAsDepartureAirportDesignator)
            {
                depAirportDesignator = "ZZZZ";
            }

            // Invariant culture keeps the four-digit 24-hour time, e.g. 14:05 gives "1405",
            // whatever the local culture.
            string depTime = flightSpecification.DepartureTime.ToString("HHmm", CultureInfo.InvariantCulture);
            string destAirportDesignator = flightSpecification.DestinationAirport.Identifier;
            if (flightSpecification.ShouldZZZZBeUsedAsDestinationAirportDesignator)
            {
                destAirportDesignator = "ZZZZ";
            }

            // flightLog specific
            EFlightLog efl = flightLog as EFlightLog;
            string atcRoute = flightLog.CalculatedATCRoute;
            if (efl != null)
            {
                // An EFlightLog rebuilds speed, level and route through GetAtcRouteString; other
                // logs fall back to the precomputed CalculatedATCRoute.
                atcRoute = efl.GetAtcRouteString();
            }

            // Short ATC info
            string estimatedElapsedTime = "0000";
            if (efl != null && efl.TripPackage != null)
            {
                // Seconds are rounded and multiplied by 10,000,000 to get TimeSpan ticks, e.g.
                // 5,430.4 s becomes 5,430 s, which is 01:30:30 and formats as "0130".
                TimeSpan tSpan = new TimeSpan((long)(Math.Round(efl.TripPackage.TimePackage.DestinationTime.In<SelnoTix.Utility.ASUnits.Time.Second>()) * 10000000));
                // The "hhmm" format drops whole days, so a duration of 24 hours or more wraps
                // around, e.g. 25:10 prints "0110".
                estimatedElapsedTime = tSpan.ToString("hhmm");
            }

            string alt1 = flightSpecification.ALT1 != null ? flightSpecification.ALT1.Identifier : string.Empty;
            string alt2 = flightSpecification.ALT2 != null ? flightSpecification.ALT2.Identifier : string.Empty;
            string otherInfo = fs != null ? fs.FlightRules.FormatOtherInfo(efl) : string.Empty;

            StringBuilder atcFlightPlanText = new StringBuilder();

            // Item 3, 8, 9, 10 and 13
            atcFlightPlanText.AppendLine("(FPL-" + atcCallsign + "-" + flightRules + typeOfFlight);
            // The count, if any, is written directly before the type designator with no separator,
            // e.g. "-02C172/L-...".
            atcFlightPlanText.AppendLine("-" + numberOfAircrafts + aircraftTypeDesignator + "/" + aircraftEquipmentDesignator + "-" + capabilities + "/" + ssrTransponderCode);
            atcFlightPlanText.AppendLine("-" + depAirportDesignator + depTime);
            // Item 15
            atcFlightPlanText.AppendLine(InsertCRLF("-" + atcRoute));
            // Item 16
            atcFlightPlanText.AppendLine("-" + destAirportDesignator + estimatedElapsedTime + " " + alt1 + " " + alt2);
            // Item 18
            atcFlightPlanText.Append("-" + otherInfo);

            if (includeSuplementaryInfo == true)
            {
                // The same "hhmm" format applies here, so an endurance of a day or more also loses
                // its days.
                string totalEnduranceInfo = flightLog.ATCEndurance.AsTimeSpan().ToString("hhmm");
                // "D3" pads the count to three digits, e.g. 4 becomes "004".
                string personsOnBoardInfo = flightSpecification.GetTotalSoulsOnboard().ToString("D3");
                string emergencyRadioInfo = aircraft.ATCInfo.EmergencyRadio;
                string survivalInfo = string.IsNullOrWhiteSpace(aircraft.ATCInfo.Survival) ? string.Empty : "S/" + aircraft.ATCInfo.Survival;
                string jacketsInfo = string.IsNullOrWhiteSpace(aircraft.ATCInfo.Jackets) ? string.Empty : "J/" + aircraft.ATCInfo.Jackets;
                string dinghiesInfo = GetDinghiesSection(aircraft.ATCInfo);
                string colorInfo = aircraft.ATCInfo.ColorAndMarkings;
                string remarksInfo = string.IsNullOrEmpty(aircraft.ATCInfo.Remarks) ? string.Empty : "N/" + aircraft.ATCInfo.Remarks;
                string pilotInCommand = string.Empty;
                if (efl != null)
                {
                    pilotInCommand = GetPilotInCommand(efl);
                }

                atcFlightPlanText.AppendLine();
                // Item 19
                atcFlightPlanText.AppendLine("-E/" + totalEnduranceInfo + " P/" + personsOnBoardInfo + " R/" + emergencyRadioInfo + " " + survivalInfo + " " + jacketsInfo + " " + dinghiesInfo);
                atcFlightPlanText.AppendLine("A/" + colorInfo + " " + remarksInfo);
                // The pilot name is upper-cased to match the rest of the message; when no pilot is
                // found it is an empty string, so "C/" stays with nothing after it.
                atcFlightPlanText.Append("C/" + pilotInCommand.ToUpperInvariant());
            }

            // The closing bracket is added in both branches, so it ends either item 18 or item 19.
            atcFlightPlanText.Append(")");

            return atcFlightPlanText.ToString();
        }

        /// <summary>
        /// Retrieves the first crew member with crew type 'Pilot' from the given flight log.
        /// </summary>
        /// <param name="flightLog">The flight log to search for a pilot.</param>
        /// <returns>The crew member who is the pilot, or null if none found.</returns>
        public static ICrewMember GetCrewTypePilot(this EFlightLog flightLog)
        {
            ICrewMember result = null;
            if (flightLog != null && flightLog.Parrent != null && flightLog.Parrent.AircraftState != null && flightLog.Parrent.AircraftState.Structure != null && flightLog.Parrent.AircraftState.Structure.CrewCompartmentList != null)
            {
                // Only the first pilot that GetCrewByType returns is taken as pilot in command;
                // which one comes first depends on that list.
                var crewData = flightLog.Parrent.AircraftState.Structure.CrewCompartmentList.GetCrewByType(CrewType.Pilot);
                if (crewData != null && crewData.Count > 0 && crewData[0].CrewMember != null)
                {
                    result = crewData[0].CrewMember;
                }
            }

            return result;
        }

        /// <summary>
        /// Gets the name of the pilot in command from the given flight log's crew structure.
        /// </summary>
        /// <param name="flightLog">The flight log to search.</param>
        /// <returns>The pilot's full name or crew member ID, otherwise an empty string.</returns>
        private static string GetPilotInCommand(EFlightLog flightLog)
        {
            string result = string.Empty;
            ICrewMember crewMember = GetCrewTypePilot(flightLog);
            if (crewMember != null)
            {
                // When the full name is blank, the crew member ID is used so that item C/ still
                // holds something.
                result = string.IsNullOrWhiteSpace(crewMember.FullName) ? crewMember.CrewMemberID : crewMember.FullName;
            }

            return result;
        }

        /// <summary>
        /// Inserts carriage return and line feed characters in a string at strategic break points.
        /// </summary>
        /// <param name="text">The input string to format.</param>
        /// <returns>A new string with line breaks inserted.</returns>
        /// <exception cref="Exception">Thrown if an error occurs during string formatting.</exception>
        public static string InsertCRLF(this string text)
        {
            List<char> textAsList = new List<char>();
            // Lines are broken at or before index 69; each inserted newline is then followed by a
            // further 71 characters.
            int sequenceBreak = 69;
            try
            {
                // Short text is returned unchanged. Null text throws, and that exception is
                // wrapped by the catch below.
                if (text.Length <= sequenceBreak)
                {
                    return text;
                }

                char charToGiveNewLine = " ".ToCharArray()[0];
                char graceCharToGiveNewLine = "-".ToCharArray()[0];
                textAsList.AddRange(text.ToCharArray());
                while (sequenceBreak < textAsList.Count - 1)
                {
                    // The loop scans back up to 25 characters for a break point. When none is
                    // found, the line is broken at the limit itself, even inside a word.
                    for (int i = 0; i <= 25; i++)
                    {
                        if (textAsList[sequenceBreak - i] == charToGiveNewLine)
                        {
                            // A space at the break is removed so the next line does not begin with
                            // a blank.
                            textAsList.RemoveRange(sequenceBreak - i, 1);
                            sequenceBreak -= i;
                            break;
                        }

                        if (textAsList[sequenceBreak - i] == graceCharToGiveNewLine)
                        {
                            // A hyphen is kept and the newline goes before it, so the next line
                            // starts with the hyphen.
                            sequenceBreak -= i;
                            break;
                        }
                    }

                    textAsList.InsertRange(sequenceBreak, Environment.NewLine.ToCharArray());
                    // The step covers the two characters of Environment.NewLine plus the line
                    // length, so the next break falls about 69 characters into the new line.
                    sequenceBreak += 71;
                }

                return new string(textAsList.ToArray());
            }
            catch (Exception ex)
            {
                throw new Exception("Error Inserting CRLF", ex);
            }
        }

        /// <summary>
        /// Gets the ATC-formatted route string for a flight log using speed, altitude, and generated routing info.
        /// </summary>
        /// <param name="flightlog">The flight log containing data.</param>
        /// <returns>A formatted ATC route string.</returns>
        public static string GetAtcRouteString(this EFlightLog flightlog)
        {
            StringBuilder builder = new StringBuilder();
            if (flightlog != null)
            {
                EFlightLog fl = flightlog;
                var flightSpec = flightlog.Parrent as EFlightSpecification;
                if (flightSpec != null && flightSpec.FlightRules != null && flightSpec.FlightRoute != null)
                {
                    builder.Append(flightSpec.FlightRules.FormatSpeed(fl.ATCSpeed));
                    if (flightSpec.ForceFilingFlightLevelUnit && fl.ATCFlightLevel != null)
                    {
                        if (flightSpec.FilingFlightLevelUnit == FilingFlightLevelUnit.StandardMetric)
                        {
                            // ConvertTo is called on the shared ATCFlightLevel object, so this
                            // changes the flight log's own unit and not just this output.
                            fl.ATCFlightLevel.ConvertTo(new Meter());
                        }
                        else
                        {
                            fl.ATCFlightLevel.ConvertTo(new Feet());
                        }

                        builder.Append(flightSpec.FlightRules.FormatFlightLevel(fl.ATCFlightLevel, flightSpec.FilingFlightLevelUnit));
                    }
                    else
                    {
                        builder.Append(flightSpec.FlightRules.FormatFlightLevel(fl.ATCFlightLevel));
                    }

                    builder.Append(" ");
                    string routeFormated = fl.CalculatedATCRoute;
                    if (flightSpec.UseSpecifiedATCRoutingForFiling)
                    {
                        // A specified routing replaces the route calculated for the log, but speed
                        // and level still come from the log.
                        routeFormated = flightSpec.GetATCRoute(flightSpec.FlightRoute, true);
                    }

                    builder.Append(flightSpec.FlightRules.FormatATCRoute(routeFormated));
                }
            }

            return builder.ToString();
        }

        /// <summary>
        /// Gets the short flight rules code (I, V, Y, or Z) based on the type of flight rules.
        /// </summary>
        /// <param name="flightRules">The flight rules object.</param>
        /// <returns>A one-letter code corresponding to the flight rule type.</returns>
        public static string GetShortFlightRules(IEFlightRules flightRules)
        {
            // The checks run in this order and the first type match wins. An unknown rules type
            // yields an empty string, which leaves the rules letter out of item 8.
            if (flightRules is EInstrumentalFlightRules)
            {
                return "I";
            }

            if (flightRules is EVisualFlightRules)
            {
                return "V";
            }

            if (flightRules is IFRThenVFRFlightRule)
            {
                return "Y";
            }

            if (flightRules is VFRThenIFRFlightRule)
            {
                return "Z";
            }

            return string.Empty;
        }

        /// <summary>
        /// Formats the dinghy section used in ATC filings using information from aircraft ATC info.
        /// </summary>
        /// <param name="aircraftInfo">The aircraft ATC information.</param>
        /// <returns>Formatted dinghy string or empty if not applicable.</returns>
        private static string GetDinghiesSection(IEAircraftATCInfo aircraftInfo)
        {
            // A missing or non-numeric count parses to 0, so no D/ section is written; the count
            // is read before the null check on aircraftInfo.
            _ = int.TryParse(aircraftInfo.NumberOfDinggues, out int numberOfDinghies);
            if (aircraftInfo != null && numberOfDinghies > 0)
            {
                string cover = (aircraftInfo.Cover ? " C " : " ") + aircraftInfo.DinghyColor;
                // The count is padded to two digits, e.g. "D/02 6 C YELLOW"; C appears only when a
                // cover is fitted.
                return "D/" + numberOfDinghies.ToString("D2") + " " + aircraftInfo.Capacity + cover;
            }

            return string.Empty;
        }

        /// <summary>
        /// Converts a string of persons on board into a properly formatted 3-digit string.
        /// </summary>
        /// <param name="persons">Input string representing the number of persons.</param>
        /// <returns>Formatted 3-digit string or "TBN" if invalid.</returns>
        private static string FormatPersonsOnBoard(string persons)
        {
            // Anything that is blank, "TBN" or not a number gives "TBN"; otherwise the value is
            // padded to three digits.
            if (!string.IsNullOrWhiteSpace(persons) && !persons.Equals("TBN", StringComparison.InvariantCultureIgnoreCase) && int.TryParse(persons, NumberStyles.Any, CultureInfo.InvariantCulture, out int aux))
            {
                return aux.ToString("D3");
            }

            return "TBN";
        }

        /// <summary>
        /// Generates a dictionary mapping flight phases to their corresponding flight navigation events.
        /// Includes climb, cruise, and descent phases with adjusted timings for each event.
        /// </summary>
        /// <param name="flightLog">The flight log to extract event sequence data from.</param>
        /// <returns>A dictionary of flight phase codes and associated navigational events.</returns>
        public static Dictionary<FlightPhaseCode, List<IEFlightNavEvent>> GenerateFlightSequenceEvents(this EFlightLog flightLog)
        {
            Dictionary<FlightPhaseCode, List<IEFlightNavEvent>> results = new Dictionary<FlightPhaseCode, List<IEFlightNavEvent>>();
            if (flightLog == null || flightLog.Parrent == null || flightLog.TripPackage == null)
            {
                return results;
            }

            IEFlightSpecification flightSpecification = flightLog.Parrent;
            EFlightSequence fs = flightLog.GetFlightSequence();

            // Events whose phase is Unknown count as climb, so the cruise filter below has to
            // exclude them as well.
            List<IEFlightNavEvent> climbEvents = new List<IEFlightNavEvent>(fs.NavEvents.Where(e => e.Phase.PhaseCode == FlightPhaseCode.ClimbPhase || e.Phase.PhaseCode == FlightPhaseCode.Unknown));
            if (climbEvents.Any())
            {
                if (climbEvents.Count > 1)
                {
                    // Each event's exit is chained to the next event's entry; the last climb event
                    // then ends at departure plus climb time.
                    AdjustExitTimes(climbEvents);
                }

                IEFlightNavEvent navEvent = climbEvents.Last();
                navEvent.ExitTime = flightSpecification.DepartureTime.Add(flightLog.ClimbTime);
            }

            List<IEFlightNavEvent> descentEvents = new List<IEFlightNavEvent>(fs.NavEvents.Where(e => e.Phase.PhaseCode == FlightPhaseCode.InitialDescent || e.Phase.PhaseCode == FlightPhaseCode.DescendPhase || e.Phase.PhaseCode == FlightPhaseCode.APPROACH));
            // Descent is taken to start at departure plus trip time minus descent time. A missing
            // TripPackage ends the method early above.
            DateTime firstDescentEventEntryTime = flightSpecification.DepartureTime.Add(flightLog.TripPackage.TimePackage.DestinationTime.TimeSpan).Subtract(flightLog.DescentTime);
            if (descentEvents.Any())
            {
                if (descentEvents.Count > 1)
                {
                    AdjustExitTimes(descentEvents);
                    // When the last descent event is on-block, its entry time is the arrival, so
                    // the descent start is counted back from it and the event is given zero
                    // duration.
                    if (descentEvents.Last().EntryFuelState is EOnBlockFuelState)
                    {
                        firstDescentEventEntryTime = descentEvents.Last().EntryTime.Subtract(flightLog.DescentTime);
                        descentEvents.Last().ExitTime = descentEvents.Last().EntryTime;
                    }
                }

                descentEvents.First().EntryTime = firstDescentEventEntryTime;
                // Descent events that begin before the computed descent start are removed. The
                // first event's entry was just set to that start, so it always stays.
                if (descentEvents.Any(e => e.EntryTime < firstDescentEventEntryTime))
                {
                    List<IEFlightNavEvent> navEventsToDelete = new List<IEFlightNavEvent>();
                    foreach (IEFlightNavEvent descentEv in descentEvents)
                    {
                        if (descentEv.EntryTime < firstDescentEventEntryTime)
                        {
                            navEventsToDelete.Add(descentEv);
                        }
                    }

                    foreach (IEFlightNavEvent navEventToDelete in navEventsToDelete)
                    {
                        descentEvents.Remove(navEventToDelete);
                    }
                }
            }

            // Cruise is every phase not claimed by climb or descent, so the three lists never
            // share an event.
            List<IEFlightNavEvent> cruiseNavEvents = new List<IEFlightNavEvent>(fs.NavEvents.Where(e => e.Phase.PhaseCode != FlightPhaseCode.ClimbPhase && e.Phase.PhaseCode != FlightPhaseCode.Unknown && e.Phase.PhaseCode != FlightPhaseCode.InitialDescent && e.Phase.PhaseCode != FlightPhaseCode.DescendPhase && e.Phase.PhaseCode != FlightPhaseCode.APPROACH));

            if (cruiseNavEvents.Any())
            {
                AdjustExitTimes(cruiseNavEvents);
            }

            IEFlightNavEvent climbEndEventForCruise = climbEvents.LastOrDefault();
            if (climbEndEventForCruise != null && cruiseNavEvents.Any())
            {
                // Cruise is joined to the climb end and the descent start before the overlap test,
                // so only the inner events are judged against them.
                cruiseNavEvents.First().EntryTime = climbEndEventForCruise.ExitTime;
            }

            IEFlightNavEvent descentStartEventForCruise = descentEvents.FirstOrDefault();
            if (descentStartEventForCruise != null && cruiseNavEvents.Any())
            {
                cruiseNavEvents.Last().ExitTime = descentStartEventForCruise.EntryTime;
            }

            List<IEFlightNavEvent> eventsToRemove = new List<IEFlightNavEvent>();
            foreach (IEFlightNavEvent ev in cruiseNavEvents)
            {
                // Events reaching more than a minute into climb or descent are dropped. One event
                // can be added twice, which is harmless because Remove ignores events that are
                // absent.
                if (climbEndEventForCruise != null && !CompareWithTolerance(ev.EntryTime, climbEndEventForCruise.ExitTime, TimeSpan.FromMinutes(1)) && ev.EntryTime < climbEndEventForCruise.ExitTime)
                {
                    eventsToRemove.Add(ev);
                }

                if (descentStartEventForCruise != null && !CompareWithTolerance(ev.ExitTime, descentStartEventForCruise.EntryTime, TimeSpan.FromMinutes(1)) && ev.ExitTime > descentStartEventForCruise.EntryTime)
                {
                    eventsToRemove.Add(ev);
                }
            }

            foreach (IEFlightNavEvent ev in eventsToRemove)
            {
                cruiseNavEvents.Remove(ev);
            }

            // Validate and adjust
            if (climbEndEventForCruise != null && cruiseNavEvents.Any())
            {
                cruiseNavEvents.First().EntryTime = climbEndEventForCruise.ExitTime;
            }

            if (descentStartEventForCruise != null && cruiseNavEvents.Any())
            {
                cruiseNavEvents.Last().ExitTime = descentStartEventForCruise.EntryTime;
            }

            results.Add(FlightPhaseCode.ClimbPhase, climbEvents);
            results.Add(FlightPhaseCode.CruisePhase, cruiseNavEvents);
            results.Add(FlightPhaseCode.DescendPhase, descentEvents);
            return results;
        }

        /// <summary>
        /// Compares two DateTimes with a tolerance to determine if they are within a specified timespan.
        /// </summary>
        /// <param name="firstDateTime">First DateTime to compare.</param>
        /// <param name="secondDateTime">Second DateTime to compare.</param>
        /// <param name="tolerance">Maximum difference allowed between the two dates.</param>
        /// <returns>True if the difference is within the tolerance; otherwise false.</returns>
        private static bool CompareWithTolerance(DateTime firstDateTime, DateTime secondDateTime, TimeSpan tolerance)
        {
            // The tolerance check is strict: a difference of exactly the tolerance counts as
            // outside.
            if (firstDateTime > secondDateTime)
            {
                return firstDateTime.Subtract(secondDateTime) < tolerance;
            }
            else
            {
                return secondDateTime.Subtract(firstDateTime) < tolerance;
            }
        }

        /// <summary>
        /// Adjusts the exit times of a sequence of navigational events to align them properly in time.
        /// </summary>
        /// <param name="navEvents">The list of navigational events to adjust.</param>
        private static void AdjustExitTimes(IReadOnlyList<IEFlightNavEvent> navEvents)
        {
            // With zero or one event there is nothing to chain; the last event's exit is never
            // changed here.
            if (navEvents == null || !navEvents.Any() || navEvents.Count == 1)
            {
                return;
            }

            for (int i = 0; i < navEvents.Count; i++)
            {
                if (navEvents.Count > i + 1)
                {
                    IEFlightNavEvent currentEvent = navEvents[i];
                    IEFlightNavEvent nextEvent = navEvents[i + 1];
                    currentEvent.ExitTime = nextEvent.EntryTime;
                }
            }
        }
    }
}
