/*
 * Converts a flight specification and its flight log into a transfer object, and can render that
 * object as an ATC flight plan text. ToDTOFlightLog is the entry point: the log-aware
 * ToDTOFlightSpec picks the ATC route and calls the plain overload, which fills airports, aircraft
 * state, routes, levels, fuel and ETOPS data. The log-aware overload then rebuilds the aircraft
 * ATC block from the log, and the waypoints are parsed one by one. GenerateShortATC reads only the
 * finished transfer object, so it must run after ToDTOFlightLog with a log that had an aircraft.
 * All members are static and share no state apart from the logger reached through ASLogManager.
 */
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.Crew;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;


namespace SelnoTix.Domain.ASFlight.Mediator
{
    /// <summary>
    /// Stateless mapping helpers; the only entry points are ToDTOFlightLog, GenerateShortATC and
    /// ToDTORoute, and every other member is a step they call.
    /// </summary>
    public static class DTOFlightLogConverter
    {
        /// <summary>
        /// Builds the flight log transfer object in three parts: the flight specification, the
        /// flight times (actual destination time and ATC endurance, both in minutes), and one data
        /// point per waypoint that parses.
        /// </summary>
        public static EDTOFlightLog ToDTOFlightLog(EFlightSpecification flightSpec, EFlightLog flightLog)
        {
            // Both arguments are needed further down, so a null is logged as fatal and rethrown.
            // The message names whichever argument is missing, for example "Flightlog is null, "
            // when only the log is null.
            if (flightLog == null || flightSpec == null)
            {
                ArgumentNullException argEx = new ArgumentNullException(string.Format("{0}{1}", flightLog == null ? "Flightlog is null, " : string.Empty, flightSpec == null ? "Flightspecification is null" : string.Empty));
                ASLogManager.Instance.GetLogger(typeof(DTOFlightLogConverter)).FatalError("Arguments used for converting to DTO FlightLog are null.", argEx);
                throw argEx;
            }

            // The specification is mapped first because it is independent of the time and waypoint
            // data built after it.
            EDTOFlightLog result = new EDTOFlightLog();
            EDTOFlightSpecification dtoFlightSpec = ToDTOFlightSpec(flightSpec, flightLog);
            EDTOFlightTimes dtoFlightTimes = new EDTOFlightTimes();
            // If DestinationTime is null, ActualTime is never assigned here, and GenerateShortATC
            // reads ActualTime to build the EET field.
            if (flightLog.TripPackage.TimePackage.DestinationTime != null)
            {
                // Only values above -1.0 minute count as a real time, so -1 and anything below it
                // leave ActualTime unassigned; -0.5 would still be copied.
                if (flightLog.TripPackage.TimePackage.DestinationTime.TimeSpan.TotalMinutes > -1.0)
                {
                    dtoFlightTimes.ActualTime = ToDTOTime(flightLog.TripPackage.TimePackage.DestinationTime.AsTimeSpan(), TimeUnit.Minutes);
                }
            }
            // ATC endurance is stored in minutes, like the actual time; GenerateShortATC later
            // turns it back into an hhmm string.
            if (flightLog.ATCEndurance != null)
            {
                dtoFlightTimes.ATCEndurance = ToDTOTime(flightLog.ATCEndurance.AsTimeSpan(), TimeUnit.Minutes);
            }

            result.FlightSpecification = dtoFlightSpec;
            result.FlightTimes = dtoFlightTimes;
            // The pathway container and its list are created fresh, so the list is empty rather
            // than null when the log has no waypoints.
            result.PathwayData = new EDTOPathwayData();
            result.PathwayData.DestinationData = new List<EDTODataPoint>();
            // Waypoints keep their log order. A waypoint that fails to parse is left out instead
            // of stopping the whole conversion.
            foreach (IMainlogWaypoint wp in flightLog.Waypoints)
            {
                // ParseWayPoint throws FormatException when any numeric field does not parse. The
                // catch below logs it and moves on, so DestinationData can hold fewer entries than
                // flightLog.Waypoints.
                try
                {
                    EDTODataPoint dtoWaypoint = ParseWayPoint(wp);
                    result.PathwayData.DestinationData.Add(dtoWaypoint);
                }
                catch (Exception ex)
                {
                    ASLogManager.Instance.GetLogger(typeof(DTOFlightLogConverter)).FatalError("Error while parsing waypoints.", ex);
                }
            }
            // The result can be passed straight to GenerateShortATC, which depends on the ATC data
            // and times filled above.
            return result;
        }

        /// <summary>
        /// Lays out the transfer object as a bracketed "(FPL-…)" flight plan message, one line per
        /// section, in the ICAO filed flight plan style. It expects the nested ATC data, aircraft
        /// ATC info, type specification and both flight times to be set, and ToDTOFlightSpec only
        /// sets these when the log has an aircraft.
        /// </summary>
        public static string GenerateShortATC(EDTOFlightLog dtoFlightLog)
        {
            EDTOFlightSpecification flightSpec = dtoFlightLog.FlightSpecification;
            EDTOFlightTimes flightTimes = dtoFlightLog.FlightTimes;
            EDTOAircraft aircraft = flightSpec.Aircraft;
            string callsign = flightSpec.ATCCallsign;
            string flightRules = GetShortFlightRules(flightSpec.ATCData.FlightRules);
            // ToATCTypeOfFlight returns null for a flight type it does not list, and its
            // ShortDescription is read straight away.
            string typeOfFlight = ToATCTypeOfFlight(flightSpec.ATCData.ATCFlightType).ShortDescription;
            // The aircraft count is written only for formations: 3 becomes "03", while 1 or 0
            // gives an empty string, so the aircraft type directly follows the dash.
            string aircraftNumber = flightSpec.ATCData.NumberOfAircrafts > 1 ? flightSpec.ATCData.NumberOfAircrafts.ToString("D2") : string.Empty;
            string aircraftType = aircraft.AircraftTypeSpecification.AircraftType.AircraftICAOId;
            string wakeTurbCat = GetShortWakeTurbCat(flightSpec.Aircraft.AircraftTypeSpecification.AircraftType.WakeTurbulenceCategory);
            string radioAndNavEquipment = (aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment).ToString();
            string surveillanceEquipment = (aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment).ToString();
            string departure = flightSpec.DepartureAirport.Identifier;
            string departureTime = flightSpec.DepartureTime.ToString("HHmm", CultureInfo.InvariantCulture);
            string atcSpeed = flightSpec.GetATCSpeed();
            string atcFlightLevel = flightSpec.GetATCFlightLevel();
            string atcRoute = flightSpec.FlightRoute.ATCRoute;

            string destinationAirport = flightSpec.DestinationAirport.Identifier;
            // The "hhmm" custom format writes only the hours component (0–23) and minutes. A span
            // of 1 h 35 min gives "0135".
            string eet = flightTimes.ActualTime.AsTimeSpan().ToString(@"hhmm");
            string alt1 = flightSpec.ALT1 != null ? flightSpec.ALT1.Identifier : String.Empty;
            string alt2 = flightSpec.ALT2 != null ? flightSpec.ALT2.Identifier : String.Empty;
            string atcItem18 = flightSpec.ATCItem18Code;
            // Endurance uses the same hhmm format as the EET above.
            string endurance = flightTimes.ATCEndurance.AsTimeSpan().ToString(@"hhmm");
            // The persons on board count is padded to three digits, or written as "TBN" when it is
            // not a number.
            string personsOnBoard = FormatPersonsOnBoard(flightSpec.ATCData.ATCSupplementaryInfo.PersonsOnBoard);
            string freqAvailability = aircraft.AircraftATCInfo.AircraftFrequencyAvailability.ToString();
            // Survival and life jacket codes get their "S/" and "J/" prefixes only when the
            // equipment's ToString text is not blank. Otherwise the slot stays empty and the line
            // keeps only its separating spaces.
            string survivalEquip = !string.IsNullOrWhiteSpace(aircraft.AircraftATCInfo.AircraftSurvivalEquipment.ToString()) ? "S/" + aircraft.AircraftATCInfo.AircraftSurvivalEquipment.ToString() : string.Empty;
            string jacketEquip = !string.IsNullOrWhiteSpace(aircraft.AircraftATCInfo.AircraftLifeJacketEquipment.ToString()) ? "J/" + aircraft.AircraftATCInfo.AircraftLifeJacketEquipment.ToString() : string.Empty;
            string dinghiesMarkings = GetDinghiesSection(aircraft.AircraftATCInfo);
            string acColorAndMarkings = (aircraft.AircraftATCInfo.AircraftColorAndMarkings);
            // Remarks become an "N/" entry only when present. An empty remark leaves a trailing
            // space after the A/ field.
            string remarks = !string.IsNullOrEmpty(aircraft.AircraftATCInfo.Remarks) ? "N/" + aircraft.AircraftATCInfo.Remarks : string.Empty;
            string pilotInCommand = flightSpec.ATCData.ATCSupplementaryInfo.PilotInComand;

            // Newlines are plain "\n". The route line and the item-18 line go through InsertCRLF,
            // so those two long fields are split by that extension and not by this method.
            return $"(FPL-{callsign}-{flightRules}{typeOfFlight}\n" +
                                      $"-{aircraftNumber}{aircraftType}/{wakeTurbCat}-{radioAndNavEquipment}/{surveillanceEquipment}\n" +
                                      $"-{departure}{departureTime}\n" +
                                      $"{($"-{atcSpeed}{atcFlightLevel} {atcRoute}").InsertCRLF()}\n" +
                                      $"-{destinationAirport}{eet} {alt1} {alt2}\n" +
                                      $"{($"-{atcItem18}").InsertCRLF()}\n" +
                                      $"-E/{endurance} P/{personsOnBoard} R/{freqAvailability} {survivalEquip} {jacketEquip} {dinghiesMarkings}\n" +
                                      $"A/{acColorAndMarkings} {remarks}\n" +
                                      $"C/{pilotInCommand})";
        }

        /// <summary>
        /// Builds the "D/" dinghy entry. For 2 dinghies of capacity 25 that are covered and
        /// coloured YELLOW it gives "D/02 025 C YELLOW"; uncovered gives "D/02 025 YELLOW".
        /// </summary>
        private static string GetDinghiesSection(EDTOAircraftATCInfo aircraftInfo)
        {
            // No ATC info or a dinghy count of zero or less gives an empty entry, so no "D/"
            // appears in the message.
            if (aircraftInfo != null && aircraftInfo.NumberOfDinghies > 0)
            {
                string dinghyMarkings = (aircraftInfo.DinghiesCovered ? " C " : " ") + aircraftInfo.DinghiesColor;
                return $"D/{aircraftInfo.NumberOfDinghies.ToString("D2")} {aircraftInfo.DinghiesCapacity.ToString("D3")}{dinghyMarkings}";
            }
            return string.Empty;
        }

        /// <summary>
        /// Normalises the persons on board text for the "P/" field: a number is zero-padded to
        /// three digits, and anything else becomes "TBN".
        /// </summary>
        private static string FormatPersonsOnBoard(string persons)
        {
            int count = 0;
            // Blank, "TBN" in any letter case, or text that does not parse all end in "TBN".
            // NumberStyles.Any with the invariant culture accepts forms such as " 12 ".
            if (!string.IsNullOrWhiteSpace(persons) && !persons.Equals("TBN", StringComparison.InvariantCultureIgnoreCase)
                && int.TryParse(persons, NumberStyles.Any, CultureInfo.InvariantCulture, out count))
            {
                // For example "7" becomes "007" and "152" stays "152".
                return count.ToString("D3");
            }
            return "TBN";
        }

        /// <summary>
        /// Reverses ToDTOWakeTurbCat for the message. An unknown category gives an empty string,
        /// leaving nothing after the "/" in the aircraft line.
        /// </summary>
        private static string GetShortWakeTurbCat(EDTOAircraftWakeTurbulenceCategory wtc)
        {
            if (wtc == EDTOAircraftWakeTurbulenceCategory.Heavy) return "H";
            if (wtc == EDTOAircraftWakeTurbulenceCategory.Light) return "L";
            if (wtc == EDTOAircraftWakeTurbulenceCategory.Medium) return "M";
            if (wtc == EDTOAircraftWakeTurbulenceCategory.Super) return "S";
            return string.Empty;
        }

        /// <summary>
        /// Converts the transfer flight type back into the domain type whose ShortDescription is
        /// written into the message. Seven types are listed, and any other value gives null.
        /// </summary>
        private static IEATCTypeOfFlight ToATCTypeOfFlight(EDTOATCFlightType typeOfFlight)
        {
            if (typeOfFlight == EDTOATCFlightType.General) return new Aircraft.EATCTypeOfFlight(IEATCTypeOfFlightEnum.GeneralAviation);
            if (typeOfFlight == EDTOATCFlightType.NonScheduled) return new Aircraft.EATCTypeOfFlight(IEATCTypeOfFlightEnum.NonScheduledTransport);
            if (typeOfFlight == EDTOATCFlightType.CALL) return new Aircraft.EATCTypeOfFlight(IEATCTypeOfFlightEnum.CALL);
            if (typeOfFlight == EDTOATCFlightType.FERRY) return new Aircraft.EATCTypeOfFlight(IEATCTypeOfFlightEnum.FERRY);
            if (typeOfFlight == EDTOATCFlightType.Military) return new Aircraft.EATCTypeOfFlight(IEATCTypeOfFlightEnum.Military);
            if (typeOfFlight == EDTOATCFlightType.Other) return new Aircraft.EATCTypeOfFlight(IEATCTypeOfFlightEnum.Other);
            if (typeOfFlight == EDTOATCFlightType.Scheduled) return new Aircraft.EATCTypeOfFlight(IEATCTypeOfFlightEnum.ScheduledTransport);
            return null;
        }

        /// <summary>
        /// One-letter flight rules code for the message: I, V, Y (IFR then VFR) or Z (VFR then
        /// IFR). Any other value gives an empty string.
        /// </summary>
        private static string GetShortFlightRules(EDTOATCFlightRules fr)
        {
            if (fr == EDTOATCFlightRules.IFR) return "I";
            if (fr == EDTOATCFlightRules.VFR) return "V";
            if (fr == EDTOATCFlightRules.IFR_THEN_VFR) return "Y";
            if (fr == EDTOATCFlightRules.VFR_THEN_IFR) return "Z";
            return string.Empty;
        }

        /// <summary>
        /// Turns one log waypoint, which carries all its numbers as text, into a data point of
        /// flight, fuel, meteorological and position data. Every numeric field must parse, or a
        /// FormatException escapes to the loop in ToDTOFlightLog.
        /// </summary>
        private static EDTODataPoint ParseWayPoint(IMainlogWaypoint waypoint)
        {
            string wpId = waypoint.WaypointId;
            string wpName = waypoint.WaypointName;
            double temp = ParseDouble(waypoint.Temperature, waypoint);
            double windDir = ParseDouble(waypoint.WindDirection, waypoint);
            double windVelocity = ParseDouble(waypoint.WindVelocity, waypoint);
            double gridMORA = ParseDouble(waypoint.GridMora, waypoint);
            double latitude = ParseDouble(waypoint.Latitude, waypoint);
            double longitude = ParseDouble(waypoint.Longitude, waypoint);
            double remainingFuel = ParseDouble(waypoint.RemainingFuel, waypoint);
            double minutes = ParseDouble(waypoint.Minutes, waypoint);
            double groundSpeed = ParseDouble(waypoint.GroundSpeed, waypoint);
            double trueAirspeed = ParseDouble(waypoint.TrueAirspeed, waypoint);
            // Flight level goes through the integer parser, so a decimal text such as "350.0"
            // fails and the whole waypoint is dropped.
            int flightLevel = ParseInt(waypoint.FlightLevel, waypoint);
            // The log holds accumulated time in minutes, and the data point stores it in seconds
            // (see eTime): 12.5 becomes 750.
            minutes = minutes * 60;
            // The value named here is the true airspeed minus the ground speed. For TAS 450 and GS
            // 430 it is 20, and that difference is what is stored as WindCorrection.
            double windCorrectionAngle = trueAirspeed - groundSpeed;

            // Each waypoint gets exactly one meteorological entry, at the waypoint's own flight
            // level.
            List<EDTOMeteorologicalData> mData = new List<EDTOMeteorologicalData>()
            {
                new EDTOMeteorologicalData
                {
                     FlightLevel = flightLevel,
                     Temperature = temp,
                     WindCorrection = windCorrectionAngle,
                     WindDirection = windDir,
                     WindVelocity = new EDTOSpeed
                     {
                         Value = windVelocity,
                         Unit = SpeedUnit.Knots
                     }
                }
            };

            EDTOWaypointData wpData = new EDTOWaypointData
            {
                WaypointId = wpId,
                WaypointName = wpName,
                GridMORA = gridMORA,
                Latitude = latitude,
                Longitude = longitude
            };
            // Remaining fuel is tagged as pounds whatever unit the aircraft uses elsewhere.
            EDTOFuelData fuelData = new EDTOFuelData()
            {
                RemainingFuel = new EDTOWeight
                {
                    Value = remainingFuel,
                    Unit = WeightUnit.Pounds
                }
            };
            // The value was multiplied by 60 above, so the unit here must stay Seconds to match.
            EDTOTime eTime = new EDTOTime
            {
                Value = minutes,
                Unit = TimeUnit.Seconds
            };
            EDTOFlightData fData = new EDTOFlightData
            {
                GroundSpeed = groundSpeed,
                TrueAirSpeed = new EDTOSpeed
                {
                    Value = trueAirspeed,
                    Unit = SpeedUnit.Knots
                },
                FlightLevel = flightLevel,
                AccumulatedTime = eTime
            };
            EDTODataPoint waypointResult = new EDTODataPoint()
            {
                FlightData = fData,
                FuelData = fuelData,
                MetrologicalData = mData,
                WaypointData = wpData
            };
            return waypointResult;
        }

        /// <summary>
        /// Parses with int.TryParse under the current culture. On failure it logs a critical error
        /// naming the waypoint and throws, so callers either get a value or an exception, never a
        /// default.
        /// </summary>
        private static int ParseInt(string valueString, IMainlogWaypoint waypoint)
        { 
            int result;
            if (int.TryParse(valueString, out result))
            {
                return result;
            }
            else
            {
                string msg = $"Could not parse waypoint value to int. Value for waypint {waypoint.WaypointId} {waypoint.WaypointName} is {valueString}.";
                ASLogManager.Instance.GetLogger(typeof(DTOFlightLogConverter)).CriticalError(msg);
                throw new FormatException(msg);
            }
        }

        /// <summary>
        /// Same contract as ParseInt, but uses ParsePpsDouble so either "," or "." can serve as the
        /// decimal separator.
        /// </summary>
        private static double ParseDouble(string valueString, IMainlogWaypoint waypoint) 
        {
            double result;
            if (ParsePpsDouble(valueString, out result))
            {
                return result;
            }
            else
            {
                string msg = $"Could not parse waypoint value to double. Value for waypint {waypoint.WaypointId} {waypoint.WaypointName} is {valueString}.";
                ASLogManager.Instance.GetLogger(typeof(DTOFlightLogConverter)).CriticalError(msg);
                throw new FormatException(msg);
            }
        }
        /// <summary>
        /// Rewrites every comma and dot to the current culture's decimal separator, then parses
        /// under that culture. "12.5" and "12,5" both give 12.5 whether the culture uses "." or
        /// ",".
        /// </summary>
        private static bool ParsePpsDouble(string inputString, out double result)
        {
            string decsep = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
            // inputString is dereferenced directly, so a null value throws NullReferenceException
            // and not the FormatException that ParseDouble raises.
            string def_val = inputString.Replace(",", decsep).Replace(".", decsep);
            return double.TryParse(def_val, out result);
        }

        /// <summary>
        /// Expresses a TimeSpan in the requested unit as a fractional total: 90 seconds in Minutes
        /// is 1.5. A unit outside Hours, Minutes and Seconds leaves Value at its default while Unit
        /// is still set.
        /// </summary>
        private static EDTOTime ToDTOTime(TimeSpan ts, TimeUnit unit)
        {
            EDTOTime result = new EDTOTime();
            result.Unit = unit;
            if (unit == TimeUnit.Hours)
            {
                result.Value = ts.TotalHours;
            }
            else if (unit == TimeUnit.Minutes)
            {
                result.Value = ts.TotalMinutes;
            }
            else if (unit == TimeUnit.Seconds)
            {
                result.Value = ts.TotalSeconds;
            }
            return result;
        }

        /// <summary>
        /// Log-aware specification mapping. It chooses the ATC route, delegates the shared fields
        /// to the other overload, and, when the log has an aircraft, replaces the aircraft's ATC,
        /// type, speed and ATC data with values from the log and the specification's flight rules.
        /// </summary>
        private static EDTOFlightSpecification ToDTOFlightSpec(EFlightSpecification flightSpec, EFlightLog flightLog)
        {
            // The route computed into the log is the default. A specification set to use its own
            // routing for filing overrides it with the route generated from its flight route.
            string calculatedAtcRoute = flightLog.CalculatedATCRoute;
            if (flightSpec.UseSpecifiedATCRoutingForFiling)
            {
                calculatedAtcRoute = flightSpec.GetATCRoute(flightSpec.FlightRoute, true);
            }
            // The overload receives the chosen route, so the main route transfer object already
            // carries it before it is reformatted below.
            EDTOFlightSpecification result = ToDTOFlightSpec(flightSpec, calculatedAtcRoute);
            if (flightLog != null && flightLog.Aircraft != null)
            {
                if (result.FlightRoute != null)
                {
                    // This route is formatted by the flight rules from the route chosen above, and
                    // it replaces the route set by the overload.
                    result.FlightRoute.ATCRoute = flightSpec.FlightRules.FormatATCRoute(calculatedAtcRoute);
                }
                // The log's ATC flight level, when present, overrides the level that
                // MapDTOFlightLevels copied from the specification.
                if (flightLog.ATCFlightLevel != null)
                {
                    result.Flightlevel = flightLog.ATCFlightLevel.Level;
                }
                // The whole ATC info tree is rebuilt with new empty objects here. Anything set on
                // it before is discarded, and each nested object is created before the Select*
                // calls below write into it.
                result.Aircraft.AircraftATCInfo = new EDTOAircraftATCInfo();
                result.Aircraft.AircraftATCInfo.AircraftEquipment = new EDTOAircraftEquipment();
                result.Aircraft.AircraftATCInfo.AircraftEquipment.PerformanceBasedNavigation = new EDTOPerformanceBasedNavigationCapabilities();
                result.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment = new EDTORadioAndNavigationEquipment();
                result.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.ACARSEquipment = new EDTOACARSEquipment();
                result.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.CPDLCEquipment = new EDTOCPDLCEquipment();
                result.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.RTFEquipment = new EDTORTFEquipment();
                result.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.RCPEquipment = new EDTORCPEquipment();
                result.Aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment = new EDTOSSREquipment();
                result.Aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ADSCapabilities = new EDTOADSCapabilities();
                // Mode S is marked capable before SelectEquipments runs on the surveillance
                // equipment with the log's SSR text.
                result.Aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS = new EDTOModeSCapabilities { ModeSCapable = true };
                result.Aircraft.AircraftATCInfo.AircraftFrequencyAvailability = new EDTOAircraftFrequencyAvaliability();
                result.Aircraft.AircraftATCInfo.AircraftLifeJacketEquipment = new EDTOAircraftLifeJacketEquipment();
                result.Aircraft.AircraftATCInfo.AircraftSurvivalEquipment = new EDTOAircraftSurvivalEquipment();
                result.Aircraft.AircraftTypeSpecification = new EDTOAircraftTypeSpecification();
                result.Aircraft.AircraftTypeSpecification.AircraftType = new EDTOAircraftType();
                // An existing passenger list from MapAircraftState is kept; the empty list is only
                // a fallback.
                result.PaxCompartmentList = result.PaxCompartmentList ?? new EDTOPaxCompartmentList();
                result.ATCData = new EDTOFlightATCData();
                // This empty item-18 list is replaced a few lines later by one built from the
                // specification's item-18 text.
                result.ATCData.ATCOtherItemFieldList = new EDTOATCOtherItemFieldList();
                result.ATCData.ATCSupplementaryInfo = new EDTOATCFlightSupplementaryInfo();
                result.Aircraft.AircraftTypeSpecification.AircraftType.AircraftICAOId = flightLog.Aircraft.Type.ICAOId;
                result.Aircraft.AircraftTypeSpecification.AircraftType.AircraftTypeName = flightLog.Aircraft.Type.Model;
                result.Aircraft.AircraftTypeSpecification.EngineType = flightLog.Aircraft.Type.EngineName;
                // The log's wake category letter is mapped case-insensitively, and anything
                // unrecognised counts as Medium.
                result.Aircraft.AircraftTypeSpecification.AircraftType.WakeTurbulenceCategory = ToDTOWakeTurbCat(flightLog.Aircraft.ATCInfo.WakeTurbulenceCategory);
                // The speed set here is replaced further down by the speed reformatted through the
                // flight rules.
                result.Aircraft.TrueAirSpeed = ToDTOSpeed(flightLog.ATCSpeed);
                result.Aircraft.AircraftATCInfo.AircraftColorAndMarkings = flightLog.Aircraft.ATCInfo.ColorAndMarkings;
                result.Aircraft.AircraftATCInfo.DinghiesColor = flightLog.Aircraft.ATCInfo.DinghyColor;
                result.Aircraft.AircraftATCInfo.DinghiesCovered = flightLog.Aircraft.ATCInfo.Cover;
                result.Aircraft.AircraftATCInfo.Remarks = flightLog.Aircraft.ATCInfo.Remarks;
                result.Aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.SelectEquipments(flightLog.Aircraft.ATCInfo.SSR);
                result.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.SelectEquipments(flightLog.Aircraft.ATCInfo.Equipment);
                result.Aircraft.AircraftATCInfo.AircraftFrequencyAvailability.SelectEmergencyRadio(flightLog.Aircraft.ATCInfo.EmergencyRadio);
                result.Aircraft.AircraftATCInfo.AircraftLifeJacketEquipment.SelectJackets(flightLog.Aircraft.ATCInfo.Jackets);
                result.Aircraft.AircraftATCInfo.AircraftSurvivalEquipment.SelectSurvivalEquipments(flightLog.Aircraft.ATCInfo.Survival);
                int cap = 0;
                int numberOfDinghies = 0;
                // Dinghy capacity and count are copied only when their text parses. Otherwise they
                // keep their defaults, and a count of zero makes GetDinghiesSection leave out the
                // "D/" entry.
                if (int.TryParse(flightLog.Aircraft.ATCInfo.Capacity, NumberStyles.Any, CultureInfo.InvariantCulture, out cap))
                {
                    result.Aircraft.AircraftATCInfo.DinghiesCapacity = cap;
                }
                if (int.TryParse(flightLog.Aircraft.ATCInfo.NumberOfDinggues, NumberStyles.Any, CultureInfo.InvariantCulture, out numberOfDinghies))
                {
                    result.Aircraft.AircraftATCInfo.NumberOfDinghies = numberOfDinghies;
                }
                // Only CALL, FERRY, military and scheduled map to their own values, so general
                // aviation and non-scheduled flights are stored as Other.
                result.ATCData.ATCFlightType = ToDTOFlightType(flightSpec.ATCTypeOfFlight);
                result.ATCData.ATCOtherItemFieldList = new EDTOATCOtherItemFieldList(flightSpec.ATCItem18.ToString());
                result.ATCData.FlightRules = ToDTOFlightRules(flightSpec.FlightRules);
                result.ATCData.NumberOfAircrafts = flightSpec.NumberOfAircrafts;
                result.ATCData.ATCSupplementaryInfo.Remarks = flightLog.Aircraft.ATCInfo.Remarks;
                // The total souls figure is stored as plain text; FormatPersonsOnBoard pads it to
                // three digits when the message is generated.
                result.ATCData.ATCSupplementaryInfo.PersonsOnBoard = flightSpec.GetTotalSoulsOnboard().ToString();
                // The pilot in command is the first member of the crew section labelled "PIC" in
                // the crew list that MapAircraftState built. Without that section the name is
                // empty.
                EDTOCrewMember pic = GetCrewMember(result, "PIC");
                result.ATCData.ATCSupplementaryInfo.PilotInComand = pic != null ? pic.Fullname : string.Empty;
                // The flight rules reformat the log's ATC speed, and ToDTOSpeed then reads its
                // leading unit letter and number.
                string newAtcSpeed = flightSpec.FlightRules.FormatSpeed(flightLog.ATCSpeed);
                result.Aircraft.TrueAirSpeed = ToDTOSpeed(newAtcSpeed);

                // Flights that begin under VFR (VFR and VFR then IFR) file an altitude unit and
                // are flagged as VFR; IFR and IFR then VFR file a flight level.
                if (result.ATCData.FlightRules == EDTOATCFlightRules.VFR || result.ATCData.FlightRules == EDTOATCFlightRules.VFR_THEN_IFR)
                {
                    result.FilingFlightLevelUnit = EDTOFlightLevelUnit.PlaintAltitude_M;
                    result.IsVFRFlight = true;
                }
                else
                {
                    result.FilingFlightLevelUnit = EDTOFlightLevelUnit.FlightLevel;
                }
            }
            return result;
        }

        /// <summary>
        /// Returns the first crew member of the first section whose identifier equals
        /// crewSectionId, with a case-sensitive match. Null is returned when there is no crew, no
        /// such section or an empty section.
        /// </summary>
        private static EDTOCrewMember GetCrewMember(EDTOFlightSpecification dtoFlightSpec, string crewSectionId)
        {
            if (dtoFlightSpec.Crew != null && dtoFlightSpec.Crew.SectionLoads.Count > 0)
            {
                EDTOCrewSectionLoad loadOfSection = dtoFlightSpec.Crew.SectionLoads.FirstOrDefault(e => e.SectionIdentifier == crewSectionId);
                if (loadOfSection != null)
                {
                    EDTOCrewMember crewMemberOfSection = loadOfSection.CrewMembers.FirstOrDefault();
                    if (crewMemberOfSection != null)
                    {
                        return crewMemberOfSection;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Maps the flight rules object by its runtime type. Null or any type not listed falls back
        /// to IFR.
        /// </summary>
        private static EDTOATCFlightRules ToDTOFlightRules(IEFlightRules flightRules)
        {
            if (flightRules == null)
            {
                return EDTOATCFlightRules.IFR;
            }
            else if (flightRules is EInstrumentalFlightRules)
            {
                return EDTOATCFlightRules.IFR;
            }
            else if (flightRules is EVisualFlightRules)
            {
                return EDTOATCFlightRules.VFR;
            }
            else if (flightRules is IFRThenVFRFlightRule)
            {
                return EDTOATCFlightRules.IFR_THEN_VFR;
            }
            else if (flightRules is VFRThenIFRFlightRule)
            {
                return EDTOATCFlightRules.VFR_THEN_IFR;
            }
            return EDTOATCFlightRules.IFR;
        }

        /// <summary>
        /// Only four flight types keep a distinct value; every other type, including general
        /// aviation and non-scheduled transport, becomes Other. typeOfFlight is dereferenced
        /// directly.
        /// </summary>
        private static EDTOATCFlightType ToDTOFlightType(IEATCTypeOfFlight typeOfFlight)
        {
            if (typeOfFlight.Type == IEATCTypeOfFlightEnum.CALL) return EDTOATCFlightType.CALL;
            if (typeOfFlight.Type == IEATCTypeOfFlightEnum.FERRY) return EDTOATCFlightType.FERRY;
            if (typeOfFlight.Type == IEATCTypeOfFlightEnum.Military) return EDTOATCFlightType.Military;
            if (typeOfFlight.Type == IEATCTypeOfFlightEnum.ScheduledTransport) return EDTOATCFlightType.Scheduled;
            return EDTOATCFlightType.Other;
        }

        /// <summary>
        /// Parses an ATC speed text made of a unit letter and a number. "K0800" gives 800 km/h,
        /// "M082" gives Mach with value 82, and any other first letter, such as "N0450", counts as
        /// knots 450.
        /// </summary>
        private static EDTOSpeed ToDTOSpeed(string atcSpeed)
        {
            // Null, blank or one-character input gives null instead of an object.
            if (!string.IsNullOrWhiteSpace(atcSpeed) && atcSpeed.Length > 1)
            {
                EDTOSpeed result = new EDTOSpeed();
                if (atcSpeed.StartsWith("K"))
                {
                    result.Unit = SpeedUnit.KilometersHour;
                }
                else if (atcSpeed.StartsWith("M"))
                {
                    result.Unit = SpeedUnit.Mach;
                }
                else
                {
                    result.Unit = SpeedUnit.Knots;
                }
                double value;
                // If the number part does not parse, the unit is still set and Value keeps its
                // default.
                if (double.TryParse(atcSpeed.Substring(1), NumberStyles.Any, CultureInfo.InvariantCulture, out value))
                {
                    result.Value = value;
                }
                return result;
            }
            return null;
        }

        /// <summary>
        /// Reads the one-letter wake turbulence code case-insensitively. "h" gives Heavy, and blank
        /// or unknown codes give Medium.
        /// </summary>
        private static EDTOAircraftWakeTurbulenceCategory ToDTOWakeTurbCat(string code)
        {
            if (!string.IsNullOrWhiteSpace(code))
            {
                if (code.Equals("H", StringComparison.InvariantCultureIgnoreCase))
                {
                    return EDTOAircraftWakeTurbulenceCategory.Heavy;
                }
                else if (code.Equals("L", StringComparison.InvariantCultureIgnoreCase))
                {
                    return EDTOAircraftWakeTurbulenceCategory.Light;
                }
                else if (code.Equals("M", StringComparison.InvariantCultureIgnoreCase))
                {
                    return EDTOAircraftWakeTurbulenceCategory.Medium;
                }
                else if (code.Equals("S", StringComparison.InvariantCultureIgnoreCase))
                {
                    return EDTOAircraftWakeTurbulenceCategory.Super;
                }
            }
            return EDTOAircraftWakeTurbulenceCategory.Medium;
        }

        /// <summary>
        /// Maps the specification fields that do not need the log. The order matters:
        /// MapAircraftState fills the crew before CMD and COP are derived inside it, and the
        /// aircraft object created afterwards is the one ToDTOFlightLog's overload writes into.
        /// </summary>
        private static EDTOFlightSpecification ToDTOFlightSpec(EFlightSpecification flightSpec, string calculatedAtcRoute)
        {
            EDTOFlightSpecification dtoFlightSpec = new EDTOFlightSpecification();
            MapDTOAirports(dtoFlightSpec, flightSpec);
            MapAircraftState(dtoFlightSpec, flightSpec);
            MapDTORoutes(dtoFlightSpec, flightSpec, calculatedAtcRoute);
            MapDTOFlightLevels(dtoFlightSpec, flightSpec);
            // Without a specification aircraft, Aircraft is not created here.
            if (flightSpec.Aircraft != null)
            {
                dtoFlightSpec.Aircraft = new EDTOAircraft
                {
                    AircraftTailNumber = flightSpec.Aircraft.TailNumber,
                    AircraftName = flightSpec.Aircraft.Name
                };
                // The weight unit is set only for kilogram, pound and tonne mass types; any other
                // type leaves AircraftWeightUnit at its default.
                if (flightSpec.Aircraft.Type.WeightUnit is Utility.ASUnits.ASMass.Kilogram)
                {
                    dtoFlightSpec.Aircraft.AircraftWeightUnit = WeightUnit.Kilograms;
                }
                else if (flightSpec.Aircraft.Type.WeightUnit is Utility.ASUnits.ASMass.Pound)
                {
                    dtoFlightSpec.Aircraft.AircraftWeightUnit = WeightUnit.Pounds;
                }
                else if (flightSpec.Aircraft.Type.WeightUnit is Utility.ASUnits.ASMass.Tonne)
                {
                    dtoFlightSpec.Aircraft.AircraftWeightUnit = WeightUnit.Tonnes;
                }
            }
            dtoFlightSpec.DepartureTime = flightSpec.DepartureTime;
            dtoFlightSpec.FLTNumber = flightSpec.FLTNumber;
            dtoFlightSpec.ShouldCarryMaxCargo = flightSpec.ShouldCarryMaxCargo;
            dtoFlightSpec.UseETOPS = flightSpec.IsExOPSFlight;
            // ETOPS alternates and circles are produced only for extended-operations flights that
            // have an airport list.
            if (flightSpec.IsExOPSFlight && flightSpec.ExOPSAirportList != null)
            {
                // Identifiers are joined with no separator: airports AAAA and BBBB give
                // "AAAABBBB". The first += starts from the existing value, and a null string
                // concatenates as empty.
                flightSpec.ExOPSAirportList.ForEach(a => dtoFlightSpec.EtopsAlternates += a.Identifier);
                dtoFlightSpec.EtopsCircleList = ToDTOETOPSCircleList(flightSpec);
            }
            dtoFlightSpec.AllowCargoOffload = flightSpec.AllowCargoOffLoad;
            // The flight type is stored as the enum name, separate from the mapped ATC flight type
            // that ToDTOFlightSpec sets.
            dtoFlightSpec.TypeOfFlightEnum = flightSpec.ATCTypeOfFlight.Type.ToString();
            dtoFlightSpec.NumberOfAircrafts = flightSpec.NumberOfAircrafts;
            dtoFlightSpec.IncludeEETInATCRemarks = flightSpec.IncludeEETInATCRemarks;
            dtoFlightSpec.ATCItem18Code = flightSpec.ATCItem18.ToString();
            dtoFlightSpec.SelectedWindTypeValue = flightSpec.SelectedWindTypeValue;
            dtoFlightSpec.SelectedWindType = ToDTOWindType(flightSpec.SelectedWindType);
            dtoFlightSpec.Fuel = ToDTOFuel(flightSpec);
            dtoFlightSpec.AutoManual = flightSpec.AutoManual;
            dtoFlightSpec.SchGuid = flightSpec.SchGuid != null ? flightSpec.SchGuid.ToString() : null;
            dtoFlightSpec.ATCCallsign = flightSpec.ATCCallsign;
            dtoFlightSpec.Gufi = flightSpec.Gufi;
            // The user, its current account and user name are read without null checks, so the
            // specification must carry a logged-in user with an account.
            dtoFlightSpec.User = new EDTOUser
            {
                Account = new EDTOAccount()
                {
                    AccountICAO = flightSpec.User.CurrentAccount.ICAO_ID,
                    AccountName = flightSpec.User.CurrentAccount.Name
                },
                UserName = flightSpec.User.UserName.UserName
            };
            // The dispatcher is copied as a crew member with an empty crew type, because no role
            // is attached.
            if (flightSpec.Dispatcher != null)
            {
                ECrewMember eDisp = flightSpec.Dispatcher;
                EDTOCrewMember dDisp = new EDTOCrewMember
                {
                    CrewMemberID = eDisp.CrewMemberID,
                    CrewTypeEnumString = string.Empty,
                    Fullname = eDisp.FullName,
                    GSMNumber = eDisp.GSMNumber,
                    IDNumber = eDisp.IDNumber
                };
                dtoFlightSpec.Dispatcher = dDisp;
            }
            return dtoFlightSpec;
        }

        /// <summary>
        /// Copies the fuel settings, converting each weight only when its source is present. A null
        /// specification gives null, and a missing taxi specification leaves both taxi fuels unset.
        /// </summary>
        private static EDTOFuel ToDTOFuel(EFlightSpecification flightSpec)
        {
            if (flightSpec != null)
            {
                EDTOFuel result = new EDTOFuel();
                if (flightSpec.TaxiSpecification != null)
                {
                    if (flightSpec.TaxiSpecification.FuelIn != null)
                    { 
                        result.TaxiInFuel = new EDTOWeight(flightSpec.TaxiSpecification.FuelIn);
                    }
                    if (flightSpec.TaxiSpecification.FuelOut != null)
                    {
                        result.TaxiOutFuel = new EDTOWeight(flightSpec.TaxiSpecification.FuelOut);
                    }
                }
                if (flightSpec.DestinationApproachFuel != null)
                {
                    result.DestinationApproachFuel = new EDTOWeight(flightSpec.DestinationApproachFuel);
                }
                if (flightSpec.AlternateApproachFuel != null)
                {
                    result.AlternateApproachFuel = new EDTOWeight(flightSpec.AlternateApproachFuel);
                }
                if (flightSpec.MininimumAlternateFuel != null)
                {
                    result.MinimumAlternateFuel = new EDTOWeight(flightSpec.MininimumAlternateFuel);
                }
                if (flightSpec.FuelPolicy != null)
                {
                    result.FuelPolicy = ToDTOFuelPolicy(flightSpec.FuelPolicy);
                }
                // Contingency data is added only when a contingency specification exists;
                // ToDTOContingency then picks ERA, RCF or plain.
                if (flightSpec.ContigencySpecification != null)
                {
                    result.EraRcfContingency = ToDTOContingency(flightSpec);
                }

                return result;
            }
            return null;
        }

        /// <summary>
        /// Copies a fuel policy with its type as an enum name. The mass and company fuel weights
        /// are included only when present.
        /// </summary>
        private static EDTOFuelPolicy ToDTOFuelPolicy(Entity.EFuelPolicy fuelPolicy)
        {
            if (fuelPolicy != null)
            {
                EDTOFuelPolicy result = new EDTOFuelPolicy();
                result.FuelPolicyEnumString = fuelPolicy.PolicyType.ToString();
                result.MinimumGainLoss = fuelPolicy.MinimumGainLoss;
                if (fuelPolicy.Mass != null)
                {
                    result.MassValue = new EDTOWeight(fuelPolicy.Mass);
                }
                if (fuelPolicy.CompanyFuel != null)
                {
                    result.CompanyFuel = new EDTOWeight(fuelPolicy.CompanyFuel);
                }
                return result;
            }
            return null;
        }

        /// <summary>
        /// Chooses the contingency shape. An ERA flight takes precedence over reduced contingency
        /// fuel, and both use a fixed 3 percent. Otherwise the specification's own percentage is
        /// used with the base type.
        /// </summary>
        private static EDTOContingency ToDTOContingency(EFlightSpecification flightSpec)
        {
            if (flightSpec.ContigencySpecification != null)
            {
                if (flightSpec.IsERAFlight)
                {
                    EDTOContingencyERA result = ToInitialDTOContigency<EDTOContingencyERA>(flightSpec, 3);
                    result.EraRcfAirport = SelnoTix.Domain.Airport.ConvertExtensionMethods.ToDTOAirport(flightSpec.ERAAirport);
                    return result;
                }
                if (flightSpec.IsReducedContingencyFuel)
                {
                    EDTOContingencyRCF result = ToInitialDTOContigency<EDTOContingencyRCF>(flightSpec, 3);
                    result.EraRcfAirport = SelnoTix.Domain.Airport.ConvertExtensionMethods.ToDTOAirport(flightSpec.RCFAirport);
                    result.RCFWaypoint = flightSpec.RCFWaypoint;
                    // RCFRoute is cast to EFlightRoute, so a route of another type throws
                    // InvalidCastException here.
                    result.RCFRoute = ((EFlightRoute)flightSpec.RCFRoute).ATCRoute;
                    result.DestAltn2 = SelnoTix.Domain.Airport.ConvertExtensionMethods.ToDTOAirport(flightSpec.RCFAlternate);
                    result.RCFALTRoute = flightSpec.RCFALTRoute.ATCRoute;
                    return result;
                }

                return ToInitialDTOContigency<EDTOContingency>(flightSpec, flightSpec.ContigencySpecification.ContigencyPercentage);
            }
            return null;
        }

        /// <summary>
        /// Creates the requested contingency type and copies the shared fields. The percentage
        /// comes from the argument, so callers can force 3 percent while the other settings still
        /// come from the specification.
        /// </summary>
        private static T ToInitialDTOContigency<T>(EFlightSpecification flightSpec, int contigencyPct) where T : EDTOContingency, new()
        {
            T result = new T();
            result.ContigencyPercentage = contigencyPct;
            if (flightSpec.ContigencySpecification != null)
            {
                result.IncludeContigencencyToAlternates = flightSpec.ContigencySpecification.IncludeContigencencyToAlternates;
                result.ContingencyFuelIsFixed = flightSpec.ContigencySpecification.ContingencyFuelIsFixed;
                result.IncludeContigencyFuelInEndurance = flightSpec.ContigencySpecification.IncludeContigencyFuelInEndurance;
                // MinimumContingencyFuel is wrapped without a null check, unlike the fuel weights
                // in ToDTOFuel.
                result.MinimumContingencyFuel = new EDTOWeight(flightSpec.ContigencySpecification.MinimumContingencyFuel);
                result.ContigencyMinutes = flightSpec.ContigencySpecification.ContigencyMinutes;
                result.ContingencyMinutesIsLesser = flightSpec.ContigencySpecification.ContingencyMinutesIsLesser;
            }

            return result;
        }

        /// <summary>
        /// Copies the wind type. ClassName holds the runtime class name of the instance, not the
        /// declared interface, so different implementations stay distinct.
        /// </summary>
        private static EDTOWindType ToDTOWindType(IEWindType selectedWindType)
        {
            if (selectedWindType != null)
            {
                return new EDTOWindType()
                {
                    IsForecastedType = selectedWindType.IsForecastedType,
                    Name = selectedWindType.Name,
                    TypeId = selectedWindType.TypeId,
                    ClassName = selectedWindType.GetType().Name
                };
            }
            return null;
        }

        /// <summary>
        /// Builds the ETOPS circles per airport. Each ExOPS airport gets the custom circle when one
        /// is set, plus one circle per non-null structural entry. For 2 airports, a custom circle
        /// and 3 structural entries, that is 2 × (1 + 3) = 8 circles.
        /// </summary>
        private static EDTOETOPSCircleList ToDTOETOPSCircleList(EFlightSpecification flightSpec)
        {
            // A null airport list gives null, while an empty list gives an empty circle list.
            EDTOETOPSCircleList result = null;
            if (flightSpec.ExOPSAirportList != null)
            {
                result = new EDTOETOPSCircleList();
                if (flightSpec.ExOPSAirportList.Count > 0)
                {
                    foreach (NavigationDatabase.Interfaces.IAirport exOpsAirport in flightSpec.ExOPSAirportList)
                    {
                        string airportCode = exOpsAirport.Identifier;
                        if (flightSpec.ETOPSCircleCustom != null)
                        {
                            // Distance is converted to nautical miles and truncated: 412.7 NM is
                            // written as "412". A missing distance is written as "0".
                            string distanceValue = flightSpec.ETOPSCircleCustom.FlightDistance == null ? "0" : ((int)flightSpec.ETOPSCircleCustom.FlightDistance.In(new SelnoTix.Utility.ASUnits.Length.NauticalMile())).ToString(CultureInfo.InvariantCulture);//NM
                            // Time is written as whole minutes, truncated: 1 h 50 min 30 s (110.5
                            // minutes) gives "110".
                            string timeValue = ((int)flightSpec.ETOPSCircleCustom.FlightTime.TotalMinutes).ToString(CultureInfo.InvariantCulture);//Min
                            EDTOETOPSCircle circle = new EDTOETOPSCircle
                            {
                                AirportICAOCode = airportCode,
                                TypeOfCircle = flightSpec.ETOPSCircleCustom.TypeOfCircle.ToString(),
                                FlightDistance = distanceValue,
                                FlightTime = timeValue,
                                ShowOnCB = flightSpec.ETOPSCircleCustom.ShowOnCB,
                                ShowOnMap = flightSpec.ETOPSCircleCustom.ShowOnMap
                            };
                            result.ETOPSCircles.Add(circle);
                        }
                        if (flightSpec.ETOPSCirclesStructual != null && flightSpec.ETOPSCirclesStructual.Count > 0)
                        {
                            // The structural circles are repeated for every airport. Only the
                            // airport code differs between the copies.
                            foreach (int podIndex in flightSpec.ETOPSCirclesStructual.Keys)
                            {
                                IEETOPSCircle structualCircle = flightSpec.ETOPSCirclesStructual[podIndex];
                                if (structualCircle != null)
                                {
                                    string distanceValue = structualCircle.FlightDistance == null ? "0" : ((int)structualCircle.FlightDistance.In(new SelnoTix.Utility.ASUnits.Length.NauticalMile())).ToString(CultureInfo.InvariantCulture);//NM
                                    string timeValue = ((int)structualCircle.FlightTime.TotalMinutes).ToString(CultureInfo.InvariantCulture);//Min
                                    EDTOETOPSCircle circle = new EDTOETOPSCircle
                                    {
                                        AirportICAOCode = airportCode,
                                        TypeOfCircle = structualCircle.TypeOfCircle.ToString(),
                                        FlightDistance = distanceValue,
                                        FlightTime = timeValue,
                                        ShowOnCB = structualCircle.ShowOnCB,
                                        ShowOnMap = structualCircle.ShowOnMap
                                    };
                                    result.ETOPSCircles.Add(circle);
                                }
                            }
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Copies the four planned flight levels unchanged. The log-aware overload may later
        /// replace the main level with the log's ATC level.
        /// </summary>
        private static void MapDTOFlightLevels(EDTOFlightSpecification dtoFlightSpec, EFlightSpecification flightSpec)
        {
            dtoFlightSpec.Flightlevel = flightSpec.Flightlevel;
            dtoFlightSpec.FlightlevelAlt1 = flightSpec.FlightlevelAlt1;
            dtoFlightSpec.FlightlevelAlt2 = flightSpec.FlightlevelAlt2;
            dtoFlightSpec.FlightlevelDAlt = flightSpec.FlightlevelDAlt;
        }

        /// <summary>
        /// Only the main route receives the calculated ATC route; the alternate routes pass null,
        /// so they keep their own stored ATC route.
        /// </summary>
        private static void MapDTORoutes(EDTOFlightSpecification dtoFlightSpec, EFlightSpecification flightSpec, string calculatedAtcRoute)
        {
            dtoFlightSpec.FlightRoute = ToDTORoute(flightSpec.FlightRoute, calculatedAtcRoute);
            dtoFlightSpec.ALT1Route = ToDTORoute(flightSpec.ALT1Route, null);
            dtoFlightSpec.ALT2Route = ToDTORoute(flightSpec.ALT2Route, null);
            dtoFlightSpec.DALTRoute = ToDTORoute(flightSpec.DALTRoute, null);
        }

        /// <summary>
        /// Converts a route, or returns null for a null route. It is public, and a blank
        /// calculatedRoute keeps the route's own ATC text.
        /// </summary>
        public static EDTORoute ToDTORoute(EFlightRoute route, string calculatedRoute)
        {
            if (route != null)
            {
                EDTORoute result = new EDTORoute();
                result.ATCRoute = string.IsNullOrWhiteSpace(calculatedRoute) ? route.ATCRoute : calculatedRoute;
                result.FMSId = route.FMSId;
                result.FlightLevel = route.FlightLevel;
                // A route with no source is labelled "N/A" in both source fields.
                result.SourceName = route.RouteSource == null ? "N/A" : route.RouteSource.ShortName;
                result.SourceDescription = route.RouteSource == null ? "N/A" : route.RouteSource.Description;
                if (route.RouteDistance != null)
                {
                    // Distance is stored as the raw base value of the route's distance object,
                    // with no unit attached.
                    result.Distance = route.RouteDistance.BaseValue;
                }
                if (route.ValidationState != null)
                {
                    EDTORouteValidationState valState = new EDTORouteValidationState();
                    valState.IsNAVValid = route.ValidationState.IsNAVValid;
                    valState.IsRegionValid = route.ValidationState.IsRegionValid;
                    valState.CFMUValidationMessage = route.ValidationState.CFMUValidationMessage;
                    valState.NavValidationMessage = route.ValidationState.NavValidationMessage;
                    result.ValidationState = valState;
                }
                return result;
            }
            return null;
        }

        /// <summary>
        /// Maps departure, destination and alternates. When the specification asks for "ZZZZ" as
        /// the departure or destination designator, the real airport is replaced by a user-defined
        /// point with that identifier.
        /// </summary>
        private static void MapDTOAirports(EDTOFlightSpecification dtoFlightSpec, EFlightSpecification flightSpec)
        {
            if (flightSpec.ShouldZZZZBeUsedAsDepartureAirportDesignator && flightSpec.DepartureAirport != null)
            {
                // A missing position falls back to 0,0 so the temporary point can still be built.
                var position = flightSpec.DepartureAirport.Position ?? new Utility.ASGeometry.Coordinates.ASSphereCoord2D(0, 0);
                // The temporary point has id -1 and the identifier "ZZZZ", and copies the real
                // airport's FIR into both FIR slots, so only the designator and the location
                // details change.
                var temporaryAirport = new Airport.EUserAirport(new NavigationDatabase.Entity.EPoint
                (-1, position.Latitude, position.Longitude, flightSpec.DepartureAirport.FIR, flightSpec.DepartureAirport.FIR, "ZZZZ", "", "", "", "USER DEFINED"),
                                                                false, "", NavigationDatabase.Interfaces.AirportTypeEnum.AIRPORT, "0", false, "");
                dtoFlightSpec.DepartureAirport = Airport.ConvertExtensionMethods.ToDTOAirport(temporaryAirport);
            }
            else if (flightSpec.DepartureAirport != null)
            {
                dtoFlightSpec.DepartureAirport = Airport.ConvertExtensionMethods.ToDTOAirport(flightSpec.DepartureAirport);
            }

            if (flightSpec.ShouldZZZZBeUsedAsDestinationAirportDesignator && flightSpec.DestinationAirport != null)
            {
                var position = flightSpec.DestinationAirport.Position ?? new Utility.ASGeometry.Coordinates.ASSphereCoord2D(0, 0);
                var temporaryAirport = new Airport.EUserAirport(new NavigationDatabase.Entity.EPoint
                (-1, position.Latitude, position.Longitude, flightSpec.DestinationAirport.FIR, flightSpec.DestinationAirport.FIR, "ZZZZ", "", "", "", "USER DEFINED"),
                                                                false, "", NavigationDatabase.Interfaces.AirportTypeEnum.AIRPORT, "0", false, "");
                dtoFlightSpec.DestinationAirport = Airport.ConvertExtensionMethods.ToDTOAirport(temporaryAirport);
            }
            else if (flightSpec.DestinationAirport != null)
            {
                dtoFlightSpec.DestinationAirport = Airport.ConvertExtensionMethods.ToDTOAirport(flightSpec.DestinationAirport);
            }

            // DALT, ALT1 and ALT2 are converted only when set, with no ZZZZ substitution.
            if (flightSpec.DALT != null)
            {
                dtoFlightSpec.DALT = Airport.ConvertExtensionMethods.ToDTOAirport(flightSpec.DALT);
            }

            if (flightSpec.ALT1 != null)
            {
                dtoFlightSpec.ALT1 = Airport.ConvertExtensionMethods.ToDTOAirport(flightSpec.ALT1);
            }

            if (flightSpec.ALT2 != null)
            {
                dtoFlightSpec.ALT2 = Airport.ConvertExtensionMethods.ToDTOAirport(flightSpec.ALT2);
            }
        }

        /// <summary>
        /// Fills the cargo, passenger, crew and profile data from the aircraft state. Nothing is
        /// mapped unless the state is an EAircraftState.
        /// </summary>
        private static void MapAircraftState(EDTOFlightSpecification dtoFlightSpec, EFlightSpecification flightSpec)
        {
            Aircraft.EAircraftState aircraftState = flightSpec.AircraftState as Aircraft.EAircraftState;
            if (aircraftState != null)
            {
                dtoFlightSpec.CargoCompartmentList = ToDTOCargoCompartmentList(aircraftState.Structure.CargoCompartmentList as Aircraft.ECargoCompartmentList);
                // The climb and descend profiles are read without null checks, unlike the
                // configuration and cruise profile below.
                dtoFlightSpec.ClimbProfileId = aircraftState.CurrentClimbProfile.Id;
                dtoFlightSpec.DescendProfileId = aircraftState.CurrentDescendProfile.Id;
                if (aircraftState.CurrentConfiguration != null)
                {
                    dtoFlightSpec.MassAndBalanceConfigurationId = aircraftState.CurrentConfiguration.Id;
                }
                if (aircraftState.CurrentCruiseProfile != null)
                {
                    EDTOCruiseProfile cruiseProfile = new EDTOCruiseProfile();
                    // A plain cruise profile records its Id and, for the three known subclasses,
                    // its profile type. Any other profile is handled in the else branch as an
                    // interpolated profile.
                    if (aircraftState.CurrentCruiseProfile is Aircraft.EAircraftCruiseProfile)
                    {
                        cruiseProfile.Id = aircraftState.CurrentCruiseProfile.Id;
                        if (aircraftState.CurrentCruiseProfile is Aircraft.EAircraftMachIndexedCruiseProfile)
                        {
                            cruiseProfile.ProfileType = CruiseProfileType.MachIndexedProfile;
                        }
                        else if (aircraftState.CurrentCruiseProfile is Aircraft.EAircraftCostIndexedCruiseProfile)
                        {
                            cruiseProfile.ProfileType = CruiseProfileType.CostIndexedProfile;
                        }
                        else if (aircraftState.CurrentCruiseProfile is Aircraft.EAircraftNonIndexedCruiseProfile)
                        {
                            cruiseProfile.ProfileType = CruiseProfileType.NonIndexedProfile;
                        }
                    }
                    else
                    {
                        cruiseProfile.Index = aircraftState.CurrentCruiseProfile.Index;
                        // The interpolated case records the lower and upper profile ids plus the
                        // index. The profile is cast with as, so it must be an
                        // EInterpolatedCruiseProfile.
                        cruiseProfile.LowerProfileId = (aircraftState.CurrentCruiseProfile as Aircraft.Entity.Profiles.EInterpolatedCruiseProfile).LowerProfile.Id;
                        cruiseProfile.HigherProfileId = (aircraftState.CurrentCruiseProfile as Aircraft.Entity.Profiles.EInterpolatedCruiseProfile).HigherProfile.Id;
                        if  (aircraftState.CurrentCruiseProfile is Aircraft.Entity.Profiles.EInterpolatedMachProfile)
                        {
                            cruiseProfile.ProfileType = CruiseProfileType.InterpolatedMachProfile;
                        }
                        else
                        {
                            cruiseProfile.ProfileType = CruiseProfileType.InterpolatedIndexProfile;
                        }
                    }
                    // The name is copied for both the plain and interpolated cases.
                    cruiseProfile.Name = aircraftState.CurrentCruiseProfile.Name;
                    dtoFlightSpec.CruiseProfile = cruiseProfile;
                }
                dtoFlightSpec.PaxCompartmentList = ToDTOPaxLoadSpec(aircraftState.Structure.PaxCompartmentList as Aircraft.EPaxCompartmentList);
                // The crew must be mapped before the GetCrewMember lookups below, because they
                // search this list.
                dtoFlightSpec.Crew = ToDTOCrewCompartmentList(aircraftState.Structure.CrewCompartmentList as Aircraft.ECrewCompartmentList);
                EDTOCrewMember pic = GetCrewMember(dtoFlightSpec, "PIC");
                EDTOCrewMember fo = GetCrewMember(dtoFlightSpec, "FO");
                // CMD and COP hold the crew member IDs of the first "PIC" and "FO" section
                // members, or an empty string when that section is missing.
                dtoFlightSpec.CMD = pic != null ? pic.CrewMemberID : string.Empty;
                dtoFlightSpec.COP = fo != null ? fo.CrewMemberID : string.Empty;
            }
        }

        /// <summary>
        /// Builds the crew sections. Crew entries without a crew member are skipped, sections left
        /// with no members are dropped, and the whole list becomes null when no section has anyone.
        /// </summary>
        private static EDTOCrewCompartmentList ToDTOCrewCompartmentList(Aircraft.ECrewCompartmentList crewCompartmentList)
        {
            if (crewCompartmentList != null)
            {
                EDTOCrewCompartmentList result = new EDTOCrewCompartmentList();
                foreach (Aircraft.ECrewCompartment eCrewCompartment in crewCompartmentList)
                {
                    EDTOCrewSectionLoad sectionLoad = new EDTOCrewSectionLoad();
                    if (eCrewCompartment.Specification != null)
                    {
                        var cSpec = eCrewCompartment.Specification;
                        sectionLoad.SectionIdentifier = cSpec.Identifier;
                        sectionLoad.Id = cSpec.Id;
                    }
                    else
                    {
                        // A compartment without a specification is labelled with Id -1 and an
                        // empty identifier, so GetCrewMember never matches it by name.
                        sectionLoad.Id = -1;
                        sectionLoad.SectionIdentifier = string.Empty;
                    }
                    foreach (IECrew crew in eCrewCompartment.Crew)
                    {
                        if (crew.CrewMember != null)
                        {
                            EDTOCrewMember crewMember = new EDTOCrewMember
                            {
                                CrewMemberID = crew.CrewMember.CrewMemberID,
                                Fullname = crew.CrewMember.FullName,
                                GSMNumber = crew.CrewMember.GSMNumber,
                                IDNumber = crew.CrewMember.IDNumber,
                                CrewTypeEnumString = crew.CrewRole == null ? string.Empty : crew.CrewRole.Type.ToString()
                            };
                            sectionLoad.CrewMembers.Add(crewMember);
                        }
                    }
                    if (sectionLoad.CrewMembers.Count > 0)
                    {
                        result.SectionLoads.Add(sectionLoad);
                    }
                }
                if (result.SectionLoads.Count > 0)
                {
                    return result;
                }
            }
            return null;
        }

        /// <summary>
        /// Builds the passenger sections. Unlike crew, every compartment is kept, even when empty.
        /// </summary>
        private static EDTOPaxCompartmentList ToDTOPaxLoadSpec(Aircraft.EPaxCompartmentList paxCompartmentList)
        {
            if (paxCompartmentList != null)
            {
                EDTOPaxCompartmentList result = new EDTOPaxCompartmentList();
                result.EnableAutoLuggage = paxCompartmentList.StandardLuggageEnabled;
                foreach (Aircraft.EPaxCompartment eSectionLoad in paxCompartmentList)
                {
                    EDTOPaxSectionLoad sectionLoad = new EDTOPaxSectionLoad();
                    if (eSectionLoad.Specification != null)
                    {
                        var pSpec = eSectionLoad.Specification;
                        sectionLoad.SectionIdentifier = pSpec.Identifier;
                        sectionLoad.Id = pSpec.Id;
                    }
                    else
                    {
                        sectionLoad.Id = -1;
                        sectionLoad.SectionIdentifier = string.Empty;
                    }
                    EDTOPaxLoad load = new EDTOPaxLoad();
                    // A standard load keeps separate counts for children, females, infants and
                    // males. Any other load is read as an adult load, and its whole adult count is
                    // put in NumberOfMales.
                    if (eSectionLoad.PaxLoad is Aircraft.EStandardPaxLoad)
                    {
                        load.NumberOfChildren = eSectionLoad.PaxLoad.NumberOf(PaxTypes.Child);
                        load.NumberOfFemales = eSectionLoad.PaxLoad.NumberOf(PaxTypes.Female);
                        load.NumberOfInfants = eSectionLoad.PaxLoad.NumberOf(PaxTypes.Infant);
                        load.NumberOfMales = eSectionLoad.PaxLoad.NumberOf(PaxTypes.Male);
                        load.IsStandardPaxLoad = true;
                    }
                    else
                    {
                        load.NumberOfMales = (eSectionLoad.PaxLoad as Aircraft.EAdultPaxLoad).AdultPax;
                    }
                    sectionLoad.PaxLoad = load;
                    result.SectionLoads.Add(sectionLoad);
                }
                // The total comes from the compartment list itself, not from adding up the counts
                // mapped above.
                result.TotalNumberOfPax = paxCompartmentList.TotalNumberOfPax();
                return result;
            }
            return null;
        }

        /// <summary>
        /// Builds the cargo sections with one weight per compartment. A compartment without a
        /// specification gets Id -1 and an empty identifier.
        /// </summary>
        private static EDTOCargoCompartmentList ToDTOCargoCompartmentList(Aircraft.ECargoCompartmentList cargoCompartmentList)
        {
            if (cargoCompartmentList != null)
            {
                EDTOCargoCompartmentList result = new EDTOCargoCompartmentList();
                foreach (Aircraft.ECargoCompartment eSectionLoad in cargoCompartmentList)
                {
                    EDTOCargoSectionLoad sectionLoad = new EDTOCargoSectionLoad();
                    if (eSectionLoad.Specification != null)
                    {
                        var pSpec = eSectionLoad.Specification;
                        sectionLoad.SectionIdentifier = pSpec.Identifier;
                        sectionLoad.Id = pSpec.Id;
                    }
                    else
                    {
                        sectionLoad.SectionIdentifier = string.Empty;
                        sectionLoad.Id = -1;
                    }
                    sectionLoad.CargoLoad = new EDTOWeight(eSectionLoad.CargoWeight);
                    result.SectionLoads.Add(sectionLoad);
                }
                // The total is the list's combined cargo and luggage weight, which may differ from
                // the sum of the per-compartment cargo weights above.
                result.TotalCargoWeight = new EDTOWeight(cargoCompartmentList.TotalCargoLuggageWeight());
                return result;
            }
            return null;
        }
    }
}
