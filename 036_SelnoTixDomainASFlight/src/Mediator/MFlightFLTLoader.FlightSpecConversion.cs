/*
 * Converts a parsed flight file object into a complete flight specification for the current user.
 * It draws on the file itself, the user's configuration, the navigation repository and the airport
 * manager. The single method ToFlightSpec runs a fixed sequence of stages: times, airports,
 * runways, aircraft, item 18 text, avoided areas, flight levels, callsign, configuration and
 * cruise profiles, fuel, flight rules, main and alternate routes, crew and load, contingency,
 * filing addresses and standard limits. Before each stage it stamps the by-reference error result
 * with that stage's code, and after each helper that can fail it returns the partly built
 * specification at once. Later stages read what earlier ones stored on the specification, so the
 * order of stages matters.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASEnrouteTerrainAnalysis;
using SelnoTix.Domain.ASFlight.Entity.AvoidCountry;
using SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses;
using SelnoTix.Domain.ASFlight.Entity.FlightLoad;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightSpecificationErrorHandling;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.Flight;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.NavigationDatabase;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASAviationCodes.ICAO;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Currency;
using SelnoTix.Utility.ASUnits.Time;
using SelnoTix.Utility.ASUnits.Length;
using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    public partial class MFlightFLTLoader
    {
        /// <summary>
        /// Returns the specification both on success and on a handled failure, so callers must
        /// check errorResult.ErrorOccurred to know whether the object is complete. errorResult is
        /// passed by reference, so the stage code written just before each step is visible to the
        /// caller even if a step throws. It is reset to NotSet only after the last stage succeeds.
        /// recalcFlight, when given, can override the main flight level and selects alternative
        /// cruise profiles for optimization. It is also handed to several Initialize helpers.
        /// </summary>
        public EFlightSpecification ToFlightSpec(FLTFile FLT, string flightListSource,
            ref FlightSpecificationErrorResult errorResult,
            IERecalcFlightSpecification recalcFlight = null)
        {
            // Start time of the whole conversion. The elapsed seconds are logged only at the final
            // return, so early returns are not timed.
            var start = DateTime.Now;

            ASLogManager.Instance.GetLogger(GetType()).InfoFormat("PPS-4981 ToFlightSpec - Convert to flightspec: {0}", FLT);
            FlightListSource flightListSourceEnum = FlightListSource.CrewBriefing;

            // Spaces become underscores and the match ignores case, so "scheduled flights" parses
            // to Scheduled_Flights. The explicit reset in the failure branch is needed because
            // Enum.TryParse writes default(FlightListSource) into the out variable when it fails.
            // That would otherwise overwrite the CrewBriefing value set on the line above.
            if (!Enum.TryParse(flightListSource.Replace(" ", "_"), true, out flightListSourceEnum))
            {
                flightListSourceEnum = FlightListSource.CrewBriefing;
            }
            Guid uniqueId;
            // A missing or malformed Gufi does not fail the load. A null value becomes an empty
            // string, TryParse rejects it and a fresh Guid is generated, so every specification
            // gets an identifier here. A non-empty UniqueId field in the file replaces this value
            // much later in the method.
            if (!Guid.TryParse(FLT.Gufi ?? string.Empty, out uniqueId))
            {
                uniqueId = Guid.NewGuid();
            }
            
            var flightSpecification = new EFlightSpecification(m_user, uniqueId);

            // The in-progress flag stays true for the whole construction and is cleared only just
            // before the final successful return. Every early return below leaves it set to true.
            flightSpecification.IsConstructionFromCBFlightInProgress = true;
            flightSpecification.User = m_user;
            // ApplicationVersion is copied only when the file carries one, so an empty value keeps
            // whatever the constructor assigned.
            if (!string.IsNullOrEmpty(FLT.ApplicationVersion))
            {
                flightSpecification.ApplicationVersion = FLT.ApplicationVersion;
            }
            // Only flights from the scheduled flight list ask the specification to initialize its
            // flight level itself. Crew briefing and other sources leave this flag false.
            flightSpecification.ShouldInitializeFlightlevel =
                flightListSourceEnum == FlightListSource.Scheduled_Flights;

            // For scheduled flights, the optimization switch comes from the user's feature
            // configuration rather than from the file. For other sources, or when the
            // specification has no optimization settings, nothing is changed here.
            if (flightSpecification.FlightLevelOptimizationSpecification != null
                && flightListSourceEnum == FlightListSource.Scheduled_Flights)
            {
                var enableFlightlevelOptimization =
                    ConfigurationUtilities.ConfigurationHelper.GetConfiguration(m_user)
                                          .Features
                                          .OptimumFlDefaultOnBool;
                flightSpecification.FlightLevelOptimizationSpecification
                                   .EnableFlightlevelOptimization = enableFlightlevelOptimization;
            }


            // Cargo is the load type used when the file names none. Enum.Parse is case-sensitive
            // and throws on a name that is not an ELoadTypes member. A valid name other than
            // Payload or ZeroFuelMass keeps the cargo type, because the switch has no case for it.
            IELoadType selectedLoadType = new ECargoType();
            if (!string.IsNullOrEmpty(FLT.LoadType))
            {
                ELoadTypes loadType = (ELoadTypes)Enum.Parse(typeof(ELoadTypes), FLT.LoadType);
                switch (loadType)
                {
                    case ELoadTypes.Payload:
                        selectedLoadType = new EPayloadType();
                        break;
                    case ELoadTypes.ZeroFuelMass:
                        selectedLoadType = new EZeroFuelMassType();
                        break;
                }
            }
            flightSpecification.SelectedLoadType = selectedLoadType;
            // The file's fuel-scheme flag is applied first. For scheduled flights only, the user's
            // feature configuration then overwrites it, so the file value has no effect for those
            // flights.
            flightSpecification.UseEasaFuelScheme = FLT.UseEasaFuelScheme;
            if (flightListSourceEnum == FlightListSource.Scheduled_Flights)
            {
                flightSpecification.UseEasaFuelScheme =
                    ConfigurationUtilities.ConfigurationHelper.GetConfiguration(m_user)
                                          .Features
                                          .UseEasaFuelSchemeBool;
            }


            //set error code and messages
            SetErrorResultErrorCodeAndErrorString(ref errorResult, FlightSpecificationErrorCode.ErrorSettingSTD,
                FlightSpecificationErrorTexts.ErrorSettingSTD);

            // The error code and text are set before the call, so if InitializeSTD reports a
            // failure or throws, errorResult names this stage. The departure time must be set
            // first. The arrival time, navigation repository, airport manager lookups, callsign
            // key and procedure searches below all read flightSpecification.DepartureTime.
            InitializeSTD(FLT, flightSpecification, recalcFlight, ref errorResult);

            //error occured, return with error result
            if (errorResult.ErrorOccurred)
            {
                return flightSpecification;
            }

            int hour, minute;
            // STA is accepted only as exactly four characters "HHMM" with both halves numeric;
            // anything else leaves ScheduledTimeOfArrival untouched. The arrival is first placed
            // on the departure's calendar date. If that moment is earlier than departure, it moves
            // to the next day. Example: a departure at 22:30 with STA "0115" gives 01:15 on the
            // same date, which is earlier, so one day is added. STA "2350" stays on the departure
            // date.
            if (!string.IsNullOrEmpty(FLT.ScheduledTimeOfArrival) && FLT.ScheduledTimeOfArrival.Length == 4 &&
                int.TryParse(FLT.ScheduledTimeOfArrival.Substring(0, 2), out hour) &&
                int.TryParse(FLT.ScheduledTimeOfArrival.Substring(2, 2), out minute))
            {
                var departureTimeInTicks = flightSpecification.DepartureTime.Ticks;
                var estimatedArrivalTime = new DateTime(flightSpecification.DepartureTime.Year,
                    flightSpecification.DepartureTime.Month, flightSpecification.DepartureTime.Day, hour, minute, 0);

                var estimatedArrivalTimeInTicks = estimatedArrivalTime.Ticks;
                // Comparing ticks is the same as comparing the two DateTime values. Departure
                // seconds count, so a departure at 10:00:30 with STA "1000" rolls the arrival to
                // the next day.
                if (departureTimeInTicks > estimatedArrivalTimeInTicks)
                {
                    //Add one day as the scehduled time is beyond our departure day.
                    estimatedArrivalTime = estimatedArrivalTime.AddDays(1);
                }
                flightSpecification.ScheduledTimeOfArrival = estimatedArrivalTime;
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                    FlightSpecificationErrorCode.ErrorInitializingAirports,
                    FlightSpecificationErrorTexts.ErrorInitializingAirports);

            // Airport resolution runs before all code below that reads the departure, destination
            // or alternate airports from the specification. A failure here stops the conversion.
            InitializeAirports(FLT, flightSpecification, recalcFlight, ref errorResult);

            //error occured, return with error result
            if (errorResult.ErrorOccurred)
            {
                return flightSpecification;
            }

            // The ZZZZ designator flags are plain copies from the file. They are applied only
            // after airport initialization has succeeded.
            flightSpecification.ShouldZZZZBeUsedAsDepartureAirportDesignator = FLT.ZZZZAsDep;
            flightSpecification.ShouldZZZZBeUsedAsDestinationAirportDesignator = FLT.ZZZZAsDest;

            SetErrorResultErrorCodeAndErrorString(ref errorResult, FlightSpecificationErrorCode.ErrorInitializingRunways,
                FlightSpecificationErrorTexts.ErrorInitializingRunways);

            InitializeRunways(FLT, flightSpecification, recalcFlight, ref errorResult);

            //error occured, return with error result
            if (errorResult.ErrorOccurred)
            {
                return flightSpecification;
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorInitializingReclearanceInFlight,
                FlightSpecificationErrorTexts.ErrorInitializingReclearanceInFlight);

            // The reclearance flag is copied as is, and no check follows, so this stage cannot
            // fail on its own.
            flightSpecification.IsReclearenceFlight = FLT.IsReclearenceFlight;

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorInitializingAircraft,
                FlightSpecificationErrorTexts.ErrorInitializingAircraft);
            // The aircraft must be in place before the type-of-flight default, cruise profiles,
            // fuel cost, flight rule fallback and contingency code below. All of these read
            // flightSpecification.Aircraft or its Type.
            InitializeAircraft(FLT, flightSpecification, ref errorResult);

            if (errorResult.ErrorOccurred)
            {
                return flightSpecification;
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorInitializingAircraftMassLimits,
                FlightSpecificationErrorTexts.ErrorInitializingAircraftMassLimits);
            // Mass limits are read in their own stage after the aircraft, and a failure returns at
            // once.
            InitializeAircraftMassLimits(FLT, flightSpecification, ref errorResult);

            if (errorResult.ErrorOccurred)
            {
                return flightSpecification;
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult, FlightSpecificationErrorCode.ErrorSettingATCItem18,
                FlightSpecificationErrorTexts.ErrorSettingATCItem18);

            // Item 18 text is processed only when present. If the file also holds the dispatcher's
            // own item 18 text, that text is cut out of the combined string and stored separately
            // on the specification.
            if (!string.IsNullOrEmpty(FLT.ATCOtherInfo))
            {
                 var atcOtherInfo = FLT.ATCOtherInfo;
                 if (!string.IsNullOrEmpty(FLT.ATCDispatcherOtherInfoItem18))
                 {
                     // Example: "DOF/X RMK/ABC TCAS" with dispatcher text "ABC" becomes "DOF/X
                     // RMK/ TCAS". The later replacement tightens this to "DOF/X RMK/TCAS". If the
                     // dispatcher text was the whole remark, trimming leaves a bare "RMK/" at the
                     // end.
                     atcOtherInfo = atcOtherInfo.Replace(FLT.ATCDispatcherOtherInfoItem18, "");
                    //strip whitespace at start and at end
                     atcOtherInfo = atcOtherInfo.Trim();
                    //if only two "/" and one " " -> remove " " and only show "RMK/"
                     atcOtherInfo = atcOtherInfo.Replace("RMK/ ", "RMK/") ;

                     // The dispatcher part is stored exactly as the file gives it, before any
                     // whitespace or TAXI rewriting.
                     flightSpecification.ATCDispatcherOtherInfoItem18 = FLT.ATCDispatcherOtherInfoItem18;
                 }
                 // Every run of whitespace, including line breaks, collapses to one blank. The
                 // TAXI rewrite then turns the first four-digit TAXI token into colon form, e.g.
                 // "TAXI0012" becomes "TAXI:0012". Replace rewrites every copy of that same token,
                 // but a second, different TAXI value is left unchanged. Also, "TAXI00125"
                 // contains the match "TAXI0012" and becomes "TAXI:00125".
                 var output = Regex.Replace(atcOtherInfo, @"\s+", " ", RegexOptions.Multiline);
                 var match = Regex.Match(output, "TAXI\\d{4}");
                 if (match.Success && !string.IsNullOrEmpty(match.Value) && match.Value.Length == 8)
                 {
                     output = output.Replace(match.Value, $"TAXI:{match.Value.Substring(4)}");
                 }
                // The cleaned text is appended to the specification's item 18 entries.
                // RemoveRMKData is then called with TOW, as the existing note says.
                flightSpecification.ATCOtherInfoItem18.Append(output);

                //add FLTCompute to filter TOW
                flightSpecification.ATCOtherInfoItem18.RemoveRMKData("TOW");

                //after append, verify field
                foreach (var add in flightSpecification.ATCOtherInfoItem18.GetFieldListCopy().Where(a => a.ValidationResult == EATCItem18EntryValidationResult.Invalid))
                {
                    // Validation runs on a copy of the entry list after all text has been
                    // appended. The first entry marked Invalid sets ErrorOccurred and replaces the
                    // stage code with InvalidATCItem18Field and that entry's own message. The
                    // method then returns, so only one invalid entry is ever reported.
                    errorResult.ErrorOccurred = true;
                    SetErrorResultErrorCodeAndErrorString(ref errorResult,
                        FlightSpecificationErrorCode.InvalidATCItem18Field,
                        add.ValidationMessage);
                    return flightSpecification;
                }
            }
            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingAvoidFIR,
                FlightSpecificationErrorTexts.ErrorSettingAvoidFIR);

            // The list is always replaced with a new empty one, so a file without AvoidFIR leaves
            // no avoided airspaces on the specification.
            flightSpecification.AvoidFIRList = new List<IEAirspace>();
            if (!string.IsNullOrWhiteSpace(FLT.AvoidFIR))
            {
                // Tokens are separated by any whitespace run. A two-character token adds every
                // airspace with that FIRId. A four-character token adds only the first airspace
                // with that Id. Tokens of other lengths, unknown ids and the empty token left by
                // leading whitespace are dropped silently, and a repeated token adds its airspaces
                // again. Example: "AB  WXYZ Q" adds all airspaces with FIRId AB and the first
                // airspace with Id WXYZ, and ignores Q.
                var avoidFIRList = Regex.Replace(FLT.AvoidFIR, @"\s+", " ").Split(" ".ToCharArray());
                // The repository is obtained for the departure time, with true as the second
                // argument, and is reused for every token.
                var navigationRepository =
                    NavigationDataManagerAccessor.Instance(flightSpecification.DepartureTime, true).Repository;

                // The PPS FLTLoader and the FLT generator put multiple FIR IDs for the same airpace 
                // if it is a FIR covering multiple controlled areas.
                foreach (var firCode in avoidFIRList)
                {
                    // Fir codes are always two characters
                    if (firCode.Length == 2)
                    {
                        foreach (var matchedAirSpace in
                            navigationRepository.Airspaces.Where(a => a.FIRId == firCode))
                        {
                            flightSpecification.AvoidFIRList.Add(matchedAirSpace);
                        }
                    }

                    // If AirSpace ID is used it is four characters
                    if (firCode.Length == 4)
                    {
                        // Only the first matching airspace is taken, so a second airspace sharing
                        // that four-character Id is never added.
                        var firstMatchingAirSpace = navigationRepository.Airspaces.FirstOrDefault(a => a.Id == firCode);

                        if (firstMatchingAirSpace != null)
                        {
                            flightSpecification.AvoidFIRList.Add(firstMatchingAirSpace);
                        }
                    }
                }
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingAvoidCountry,
                FlightSpecificationErrorTexts.ErrorSettingAvoidCountry);

            // As with FIRs, the list is reset first. Whitespace runs are collapsed before
            // splitting on single blanks. The country list is fetched once before the loop rather
            // than once per token.
            flightSpecification.AvoidCountryList = new List<ICountryDisplayItem>();
            if (!string.IsNullOrWhiteSpace(FLT.AvoidCountry))
            {
                var avoidCountryList = Regex.Replace(FLT.AvoidCountry, @"\s+", " ").Split(' ');
                var countryDisplayItems = CountryListHelper.GetCountryDisplayItems();
                foreach (var avoidedCountry in avoidCountryList)
                {
                    // Country codes are compared to the ISO3ICAO code case-sensitively and must match
                    // exactly. Unknown codes are dropped without an error.
                    var firstMatchingCountryIso2 = countryDisplayItems
                        .FirstOrDefault(c => c.ISO3ICAO == avoidedCountry);

                    if (firstMatchingCountryIso2 != null)
                    {
                        flightSpecification.AvoidCountryList.Add(firstMatchingCountryIso2);
                    }
                }
            }


            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingATCTypeOfFlight,
                FlightSpecificationErrorTexts.ErrorSettingATCTypeOfFlight);

            // The aircraft's default type of flight applies unless the file gives one. Any
            // non-empty text is wrapped in EATCTypeOfFlight without further checks here.
            IEATCTypeOfFlight typeOfFlight = flightSpecification.Aircraft.ATCInfo.DefaultTypeOfFlight;
            if (!string.IsNullOrEmpty(FLT.ATCTypeOfFlight))
            {
                typeOfFlight = new EATCTypeOfFlight(FLT.ATCTypeOfFlight);
            }

            flightSpecification.ATCTypeOfFlight = typeOfFlight;

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingFlightLevel,
                FlightSpecificationErrorTexts.ErrorSettingFlightLevel);


            int flValue;
            // Flight level precedence, from lowest to highest: a numeric FL from the file, then a
            // recalc level above zero. Only if the level is still zero is an initial level
            // calculated between departure and destination. Example: FL "350" with recalc level
            // 370 ends with the recalc call setting 370. FL "abc" with no recalc leaves zero and
            // triggers the calculation when the destination has a position.
            if (!string.IsNullOrEmpty(FLT.FL) && int.TryParse(FLT.FL, out flValue))
            {
                ASLogManager.Instance.GetLogger(GetType()).Debug("Setting FL of flight to flightlevel specified in the FLT file");
                flightSpecification.SetFlightLevel(flValue, EFlightLevelSource.ByExternalData);
            }

            if (recalcFlight != null && recalcFlight.FlightLevel > 0)
            {
                flightSpecification.SetFlightLevel(recalcFlight.FlightLevel, EFlightLevelSource.ByRecalcSelection);
            }

            ASLogManager.Instance.GetLogger(GetType()).DebugFormat("FL of flight is: {0}",
                flightSpecification.Flightlevel);

            // Only the destination's Position is checked here. DestinationAirport itself must
            // already be non-null, which airport initialization is relied on to provide.
            if (flightSpecification.Flightlevel == 0 && flightSpecification.DestinationAirport.Position != null)
            {
                ASLogManager.Instance.GetLogger(GetType()).Debug("Setting FL of flight by invoking MFlightLevelCalculator.GetInitialFlightlevel");
                var initialFlightLevel =
                    MFlightLevelCalculator.GetInitialFlightlevel(flightSpecification,
                        flightSpecification.DepartureAirport,
                        flightSpecification.DestinationAirport, false);

                flightSpecification.SetFlightLevel(initialFlightLevel,
                    EFlightLevelSource.CalculatedInitialFlightlevel);
            }

            // Alternate levels follow the main-level pattern but have no recalc override. A
            // numeric value from the file is used first; otherwise a level is calculated when both
            // ends have a position. ALT1's leg starts at the destination. The final argument is
            // true for the ALT1 and ALT2 legs and false for the main and departure alternate legs.
            if (flightSpecification.ALT1 != null)
            {
                ASLogManager.Instance.GetLogger(GetType()).DebugFormat("FLA1 of flight is {0}", FLT.FLA1);


                int flAlt1;
                if (int.TryParse(FLT.FLA1, out flAlt1))
                {
                    flightSpecification.SetFlightLevelAlt1(flAlt1, EFlightLevelSource.ByExternalData);
                }

                if (flightSpecification.FlightlevelAlt1 == 0 && flightSpecification.DestinationAirport.Position != null &&
                    flightSpecification.ALT1.Position != null)
                {
                    ASLogManager.Instance.GetLogger(GetType()).Debug("Setting Alt1 FL of flight by invoking MFlightLevelCalculator.GetInitialFlightlevel");
                    var initialFlightLevelAlt1 =
                        MFlightLevelCalculator.GetInitialFlightlevel(flightSpecification,
                            flightSpecification.DestinationAirport,
                            flightSpecification.ALT1, true);

                    flightSpecification.SetFlightLevelAlt1(initialFlightLevelAlt1,
                        EFlightLevelSource.CalculatedInitialFlightlevel);
                }
            }

            if (flightSpecification.ALT2 != null)
            {
                ASLogManager.Instance.GetLogger(GetType()).DebugFormat("FLA2 of flight is {0}", FLT.FLA2);
                int flAlt2;
                if (int.TryParse(FLT.FLA2, out flAlt2))
                {
                    flightSpecification.SetFlightLevelAlt2(flAlt2, EFlightLevelSource.ByExternalData);
                }

                // For ALT2, the leg start depends on NONJAR. Normally the leg starts at the
                // destination, but with NONJAR set it starts at ALT1. The null-conditional covers
                // NONJAR with no ALT1; in that case no level is calculated and it stays zero.
                // Example: NONJAR with ALT1 and ALT2 both positioned calculates the ALT1-to-ALT2
                // level.
                if (flightSpecification.FlightlevelAlt2 == 0)
                {
                    IAirport routeToAlt2StartPoint = flightSpecification.DestinationAirport;
                    if (FLT.NONJAR)
                    {
                        routeToAlt2StartPoint = flightSpecification.ALT1;
                    }

                    if (routeToAlt2StartPoint?.Position != null && flightSpecification.ALT2.Position != null)
                    {
                        ASLogManager.Instance.GetLogger(GetType()).Debug("Setting Alt2 FL of flight by invoking MFlightLevelCalculator.GetInitialFlightlevel");
                        var initialFlightLevelAlt2 =
                            MFlightLevelCalculator.GetInitialFlightlevel(flightSpecification,
                                routeToAlt2StartPoint,
                                flightSpecification.ALT2, true);

                        flightSpecification.SetFlightLevelAlt2(initialFlightLevelAlt2,
                            EFlightLevelSource.CalculatedInitialFlightlevel);
                    }
                }
            }

            // The departure alternate leg starts at the departure airport, and its calculation
            // passes false as the final argument, like the main leg.
            if (flightSpecification.DALT != null)
            {
                ASLogManager.Instance.GetLogger(GetType()).DebugFormat("FLDALT of flight is {0}", FLT.FLDALT);
                int flDalt;
                if (int.TryParse(FLT.FLDALT, out flDalt))
                {
                    flightSpecification.SetFlightLevelDAlt(flDalt, EFlightLevelSource.ByExternalData);
                }

                if (flightSpecification.FlightlevelDAlt == 0 && flightSpecification.DepartureAirport.Position != null &&
                    flightSpecification.DALT.Position != null)
                {
                    ASLogManager.Instance.GetLogger(GetType()).Debug("Setting DAlt FL of flight by invoking MFlightLevelCalculator.GetInitialFlightlevel");
                    var initialFlightLevelDAlt =
                        MFlightLevelCalculator.GetInitialFlightlevel(flightSpecification,
                            flightSpecification.DepartureAirport,
                            flightSpecification.DALT, false);

                    flightSpecification.SetFlightLevelDAlt(initialFlightLevelDAlt,
                        EFlightLevelSource.CalculatedInitialFlightlevel);
                }
            }

            // Summary log of the main and two alternate levels. The departure alternate level is
            // not included.
            ASLogManager.Instance.GetLogger(GetType()).DebugFormat(
                "All flightlevels set. Flightlevel is {0}. FlightlevelAlt1 is {1}. FlightlevelAlt2 is {2}",
                flightSpecification.Flightlevel.ToString(),
                flightSpecification.FlightlevelAlt1.ToString(),
                flightSpecification.FlightlevelAlt2.ToString());

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingFlightNumberAndATCCallsign,
                FlightSpecificationErrorTexts.ErrorSettingFlightNumberAndATCCallsign);


            // FLTNumber is always the file's Ident, even when that is empty. The file's ATCId
            // becomes the callsign only when present.
            flightSpecification.FLTNumber = FLT.Ident;
            if (!string.IsNullOrEmpty(FLT.ATCId))
            {
                flightSpecification.ATCCallsign = FLT.ATCId;
            }

            var callSignSpec = new ATCCallSignSpecification(
                    flightSpecification.FLTNumber, flightSpecification.DepartureAirport.Identifier,
                    flightSpecification.DepartureTime, flightSpecification.ATCCallsign);
            // The callsign manager is queried with flight number, departure identifier, departure
            // time and the current callsign. When it holds callsigns for that key, its answer
            // replaces the file value. The boolean tells it whether the flight came from the
            // scheduled list.
            if (!m_ATCCallsignManager.IsATCCallsignsEmpty(callSignSpec))
            {
                flightSpecification.ATCCallsign = m_ATCCallsignManager.GetATCCallsign(callSignSpec,
                    flightListSourceEnum == FlightListSource.Scheduled_Flights);
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingCommercialFlightNumber,
                FlightSpecificationErrorTexts.ErrorSettingCommercialFlightNumber);

            // The commercial number and the two URF ids are copied verbatim, null included.
            flightSpecification.CommercialFlightNumber = FLT.CommercialFlightNumber;

            // add support for URF military id in flt
            flightSpecification.URFMilitaryId = FLT.URFMilitaryId;
            //Support for passing URF_ID into FLTCompute 
            flightSpecification.URFId = FLT.URFId;

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorInitializingAndSettingAircraftConfiguration,
                FlightSpecificationErrorTexts.ErrorInitializingAndSettingAircraftConfiguration);

            //FLT compute - if we are on a flight from scheduled flights,
            //we want to load crewbreifing with the default aircraft configuration to get aligned with DO's
            //that what the t rule says
            if (flightListSourceEnum == FlightListSource.Scheduled_Flights)
            {
                // For scheduled flights, the default aircraft configuration is stored in the
                // shared m_StandardACConfiguration field before InitializeAircraftConfiguration
                // runs. For other sources the field is not touched here, so it keeps whatever
                // value it already held on this loader instance.
                m_StandardACConfiguration = GetDefaultAircraftConfiguration(flightSpecification);
            }

            InitializeAircraftConfiguration(FLT, flightSpecification, recalcFlight, ref errorResult);

            if (errorResult.ErrorOccurred)
            {
                return flightSpecification;
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingAircraftCruiseProfile,
                FlightSpecificationErrorTexts.ErrorSettingAircraftCruiseProfile);
            // The cruise profile stage runs after the configuration stage, and like it, returns at
            // once on error.
            InitializeAircraftCruiseProfile(FLT, flightSpecification, recalcFlight, ref errorResult);

            if (errorResult.ErrorOccurred)
            {
                return flightSpecification;
            }

            // An alternate cruise profile is applied only when the file gives a numeric id that
            // exists in the aircraft type's profile list; the match is set on the aircraft state.
            // A non-numeric value is ignored without a log, while an unknown id only logs at debug
            // level. The code relies on the type being an EAircraftType and the state an
            // EAircraftState.
            if (!string.IsNullOrEmpty(FLT.AlternateCruiseProfile))
            {
                int cruiseProfileId = 0;
                if (int.TryParse(FLT.AlternateCruiseProfile, out cruiseProfileId))
                {
                    ASLogManager.Instance.GetLogger(GetType()).DebugFormat(
                        "Found alternate cruise profile with ID: {0}",
                        cruiseProfileId);

                    var aircraftType = flightSpecification.Aircraft.Type as EAircraftType;
                    var alternateCruiseProfile = aircraftType.CruiseProfileList
                        .Where(cruiseProfileOption => cruiseProfileOption.Id == cruiseProfileId)
                        .FirstOrDefault();

                    if (alternateCruiseProfile != null)
                    {
                        ((EAircraftState)flightSpecification.AircraftState)
                            .CurrentAlternateCruiseProfile = alternateCruiseProfile;
                    }
                    else
                    {
                        ASLogManager.Instance.GetLogger(GetType()).DebugFormat(
                            "Unable to find the specified alternate cruise profile on the airraft");
                    }
                }
            }

            // This block runs only during a recalculation with optimization settings present. The
            // second and third entries of the type's profile list become the first and second
            // alternatives when they exist, and LoweredWeight is fixed at one tonne. Example:
            // profiles P0, P1, P2 give AlternativeProfile P1 and SecondAlternativeProfile P2. With
            // only P0, neither alternative is set.
            if (flightSpecification.FlightLevelOptimizationSpecification != null && recalcFlight != null)
            {
                var aircraftType = flightSpecification.Aircraft.Type as EAircraftType;
                if (aircraftType != null)
                {
                    if (aircraftType.CruiseProfileList.Count() > 1)
                    {
                        flightSpecification.FlightLevelOptimizationSpecification.AlternativeProfile =
                            aircraftType.CruiseProfileList.Skip(1).First();
                    }

                    if (aircraftType.CruiseProfileList.Count() > 2)
                    {
                        flightSpecification.FlightLevelOptimizationSpecification.SecondAlternativeProfile =
                            aircraftType.CruiseProfileList.Skip(2).First();
                    }

                    flightSpecification.FlightLevelOptimizationSpecification.LoweredWeight =
                        ASMass.Create<Tonne>(1);
                }
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorInitializingFuelAndFuelPolicy,
                FlightSpecificationErrorTexts.ErrorInitializingFuelAndFuelPolicy);

            
            // The fuel helper also receives the flight list source and the recalc flight. The cost
            // fields below are written only after it succeeds.
            InitializeFuelAndFuelPolicy(FLT, flightSpecification, flightListSourceEnum, recalcFlight, ref errorResult);

            if (errorResult.ErrorOccurred)
            {
                return flightSpecification;
            }

            // Fuel cost per liter and aircraft cost are applied only as a pair. The single |
            // evaluates both parses even when the first fails, so both out values are written and
            // one warning covers either failure. Both values are stored after the check, with or
            // without the warning.
            if (!string.IsNullOrEmpty(FLT.FuelCostPerLiter) && !string.IsNullOrEmpty(FLT.AircraftPrice))
            {
                Double fuelPrice;
                Double aircraftCost = 0.0;

                if (!parsePPSDouble(FLT.FuelCostPerLiter, out fuelPrice) |
                    !parsePPSDouble(FLT.AircraftPrice, out aircraftCost))
                {
                    ASLogManager.Instance.GetLogger(GetType()).Warning("Unable to parse fuel cost per liter or aircraft cost");
                }
                // Fuel price per liter is created as a dollar amount. The aircraft cost is stored
                // as a plain number on the aircraft.
                flightSpecification.FuelCostPerLiter = ASMoney.Create<Dollar>(fuelPrice);
                flightSpecification.Aircraft.OperationalCost = aircraftCost;
            }

            // Fuel cost per pound is independent of the pair above. After a failed parse it still
            // stores the out value, with a warning logged.
            if (!string.IsNullOrEmpty(FLT.FuelCostPerLbs))
            {
                Double fuelCostPerLbs;

                if (!parsePPSDouble(FLT.FuelCostPerLbs, out fuelCostPerLbs))
                {
                    ASLogManager.Instance.GetLogger(GetType()).Warning("Unable to parse fuel cost per lbs");
                }
                flightSpecification.FuelCostPerLbs = ASMoney.Create<Dollar>(fuelCostPerLbs);
            }

            flightSpecification.DepartureFuelPrice = String.IsNullOrEmpty(FLT.DepFuelPrice)
                ? 0
                : Convert.ToDouble(FLT.DepFuelPrice, CultureInfo.CreateSpecificCulture("en-GB"));
            flightSpecification.DestinationFuelPrice = String.IsNullOrEmpty(FLT.DestFuelPrice)
                ? 0
                : Convert.ToDouble(FLT.DestFuelPrice, CultureInfo.CreateSpecificCulture("en-GB"));

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorInitializingFlightRules,
                FlightSpecificationErrorTexts.ErrorInitializingFlightRules);

            if (FLT.ATCFlightRules != null)
            {
                switch (FLT.ATCFlightRules)
                {
                    case "I":
                        flightSpecification.FlightRules = new EInstrumentalFlightRules();
                        break;
                    case "V":
                        flightSpecification.FlightRules = new EVisualFlightRules();
                        break;
                    case "Y":
                        flightSpecification.FlightRules = new IFRThenVFRFlightRule();
                        break;
                    case "Z":
                        flightSpecification.FlightRules = new VFRThenIFRFlightRule();
                        break;
                    default:
                        throw new Exception("Unknown flight rules type");
                }
            }
            else if (flightSpecification.Aircraft != null &&
                     !string.IsNullOrEmpty(flightSpecification.Aircraft.ATCInfo.Rules) &&
                     flightSpecification.Aircraft.ATCInfo.Rules.ToUpper().Equals("V"))
            {
                flightSpecification.FlightRules = new EVisualFlightRules();
            }
            else
            {
                // Otherwise the airports decide. A departure without IFR gives VFR then IFR. An
                // IFR departure with a non-IFR destination gives IFR then VFR. Two IFR airports
                // give plain instrument rules.
                if (!flightSpecification.DepartureAirport.IFR)
                {
                    flightSpecification.FlightRules = new VFRThenIFRFlightRule();
                }
                else if (!flightSpecification.DestinationAirport.IFR)
                {
                    flightSpecification.FlightRules = new IFRThenVFRFlightRule();
                }
                else
                {
                    flightSpecification.FlightRules = new EInstrumentalFlightRules();
                }
            }

            //this will update the aircraft type 3A/3B/3C depending on the flight rules selected
            flightSpecification.UpdateFlightRules();

            SetErrorResultErrorCodeAndErrorString(ref errorResult, FlightSpecificationErrorCode.ErrorSettingATCRoute,
                FlightSpecificationErrorTexts.ErrorSettingATCRoute);

            // This setting is read once and passed to every GetApproach call below, for the main
            // route and for all three alternate legs.
            var shouldApproachAlwaysBeConnected =
                ConfigurationUtilities.ConfigurationHelper.GetConfiguration(flightSpecification.User)
                    .Features.ShouldAlwaysConnectApproachesToStarsBool;
            //Need to remove departure and destination icao from ATCRoute from STRIP, scheduled flight
            if (!string.IsNullOrEmpty(FLT.ATCRoute))
            {
                // The departure and destination codes are removed by plain substring replacement
                // wherever they occur in the route text. The result is written back into the FLT
                // object, so this method changes the caller's file object. The stay time is then
                // merged into the route string before a route is built from it.
                var departureIcaoToBeRemoved = FLT.ADEP;
                var destinationIcaoToBeRemoved = FLT.DEST;

                FLT.ATCRoute = FLT.ATCRoute.Replace(departureIcaoToBeRemoved, "");
                FLT.ATCRoute = FLT.ATCRoute.Replace(destinationIcaoToBeRemoved, "");

                var returnString =
                    FlightRouteExtensionMethods.SetStayDurationInATCRoute(FLT.ATCRoute, FLT.STAYTime);

                EFlightRoute eFlightRoute;
                // With no RouteId, a custom route is built from the text with the file's SID and
                // STAR ids. With a RouteId, a company route is built, and the file decides whether
                // the given ATC routing is used for filing. The two calls take their SID and STAR
                // arguments in different positions.
                if (string.IsNullOrEmpty(FLT.RouteId))
                {
                    eFlightRoute = FlightRouteExtensionMethods.CreateCustomFlightRoute(flightSpecification,
                        returnString, FLT.SIDId, FLT.STARId, FLT.RouteId, FLT.RouteName, "", FLT.RouteRemark,
                        FLT.RouteSource);
                }
                else
                {
                    //Depending on setting for filing, check if filing point includes sid and star, or both, or none
                    //It is either simple or complex in such a sense that there exists a setting for each AD
                    eFlightRoute = FlightRouteExtensionMethods.CreateCompanyFlightRoute(flightSpecification,
                        FLT.UseSpecifiedATCRoutingForFiling,
                        returnString, FLT.RouteId, FLT.RouteName, "", FLT.RouteRemark, FLT.SIDId, FLT.STARId, false);
                }

                // The route's flight rules are set only on a non-null route. A null result is
                // still stored below as the main route.
                if (eFlightRoute != null)
                    eFlightRoute.FlightRules =
                        EFlightRule.GetFlightRules(SpecificRouteType.StandardRoute, flightSpecification);

                // Stay details go to the first stay item only, and only when the file has stay
                // information and the route produced stay items. Missing stay fuel stores 0
                // pounds. Otherwise the value parsePPSDouble writes is stored, whether or not it
                // succeeded.
                if (!string.IsNullOrWhiteSpace(FLT.STAYInfo) &&
                    eFlightRoute != null &&
                    eFlightRoute.ATCStayItems != null &&
                    eFlightRoute.ATCStayItems.Count > 0)
                {
                    var stay = eFlightRoute.ATCStayItems.First();
                    var stayFuel = 0.0;
                    if (!String.IsNullOrEmpty(FLT.STAYFuel))
                    {
                        parsePPSDouble(FLT.STAYFuel, out stayFuel);
                    }

                    stay.Fuel = ASMass.Create<Pound>(stayFuel);
                    stay.Information = FLT.STAYInfo;
                }

                // The route and its resolution are set only when route text exists. Without
                // ATCRoute, the SID, STAR and approach stages further down skip when FlightRoute
                // is null.
                flightSpecification.FlightRoute = eFlightRoute;
                SetResolvedRoute(flightSpecification, flightSpecification.FlightRoute);
            }

            // The ALT1 leg is built only when ALT1 exists and the file has an ALT1 route text;
            // otherwise ALT1Route is cleared. Procedures are looked up for the estimated arrival
            // time. If no arrival has been estimated yet (DateTime.MinValue), the departure time
            // is used instead.
            if (flightSpecification.ALT1 != null && !String.IsNullOrEmpty(FLT.ATCA1))
            {
                var arrivalTime = flightSpecification.EstimatedArrivalTime == DateTime.MinValue
                    ? flightSpecification.DepartureTime
                    : flightSpecification.EstimatedArrivalTime;

                var atc1FlightRoute =
                    flightSpecification.ALT1FlightRouteController.CreateFlightRoute(
                        EFlightRule.GetFlightRules(SpecificRouteType.Alternate1, flightSpecification), FLT.ATCA1);
                // The leg is marked as a custom route source whether or not a company route id is
                // applied later.
                atc1FlightRoute.RouteSource = ERouteSource.CustomRouteSource;

                // With departure type MAP and an id, the leg leaves the destination on the named
                // missed approach, stored through SetSID. Otherwise a normal SID at the
                // destination is searched with the destination runway, and an empty id is passed
                // on to GetSID as is.
                if (!String.IsNullOrEmpty(FLT.DEPALT1Id) && FLT.DEPTYPEALT1 == FLTFile.DepType.MAP)
                {
                    var missedApproachWrapper =
                        GetMissedApproach(flightSpecification.DestinationAirport, arrivalTime, FLT.DEPALT1Id,
                            FLT.DestinationRunway);
                    var missedApproachSource =
                        FlightRouteExtensionMethods.GetSIDSource(missedApproachWrapper, FLT.DEPALT1Source);
                    atc1FlightRoute.SetSID(missedApproachWrapper, missedApproachSource);
                }
                else
                {
                    var sidStarWrapper =
                        GetSID(flightSpecification.DestinationAirport, arrivalTime, atc1FlightRoute, FLT.DEPALT1Id,
                            FLT.DestinationRunway);
                    var sidSource = FlightRouteExtensionMethods.GetSIDSource(sidStarWrapper, FLT.DEPALT1Source);
                    atc1FlightRoute.SetSIDWithSource(sidStarWrapper, sidSource);
                }

                // The STAR is looked up at ALT1 with the ALT1 runway and the same time as the SID.
                var sidStarEnd = GetSTAR(flightSpecification.ALT1, arrivalTime, atc1FlightRoute, FLT.STARALT1Id,
                    FLT.ALT1Runway);
                var sidEndSource = FlightRouteExtensionMethods.GetSTARSource(sidStarEnd, FLT.STARALT1Source);
                atc1FlightRoute.SetSTARWithSource(sidStarEnd, sidEndSource);

                // The approach is attached only when an id is given and
                // ShouldApproachBeFoundFromFltApproachId agrees for this airport, route and path
                // identifier. GetApproach receives the STAR just set, so the STAR lookup must come
                // first.
                if (!string.IsNullOrEmpty(FLT.ApproachALT1Id) &&
                    ShouldApproachBeFoundFromFltApproachId(flightSpecification.ALT1, atc1FlightRoute,
                        FLT.ApproachALT1PathIdentifier))
                {
                    var approachSidStarWrapper =
                        GetApproach(flightSpecification.ALT1, arrivalTime,
                            atc1FlightRoute, atc1FlightRoute.STAR, shouldApproachAlwaysBeConnected,
                            FLT.ApproachALT1Id, FLT.ALT1Runway, true, FLT.ApproachALT1PathIdentifier);
                    atc1FlightRoute.Approach = approachSidStarWrapper;
                }


                // The prepared leg is wrapped as a custom route when no ALT1 route id is given,
                // and as a company route otherwise. Both calls ask for the default
                // departure-to-alternate range.
                bool createDefaultDepToAltRange = true;

                if (string.IsNullOrEmpty(FLT.Alt1RouteId))
                {
                    flightSpecification.ALT1Route =
                        flightSpecification.ALT1FlightRouteController.CreateCustomFlightRoute(atc1FlightRoute,
                            FLT.ATCA1, createDefaultDepToAltRange);
                }
                else
                {
                    flightSpecification.ALT1Route =
                        flightSpecification.ALT1FlightRouteController.CreateCompanyFlightRoute(atc1FlightRoute,
                            FLT.Alt1RouteId, FLT.Alt1RouteName, "", FLT.Alt1RouteRemark, createDefaultDepToAltRange);
                }

                // The ALT1 level computed earlier is copied onto the route, so the flight level
                // stage must run before this one.
                if (flightSpecification.ALT1Route != null)
                    flightSpecification.ALT1Route.FlightLevel = flightSpecification.FlightlevelAlt1;

                SetResolvedRoute(flightSpecification, flightSpecification.ALT1Route);
            }
            else
            {
                flightSpecification.ALT1Route = null;
            }

            // This block mirrors the ALT1 leg with a variable start. With NONJAR, the ALT2 leg
            // starts at ALT1 and uses the ALT1 runway for its SID or missed approach. Otherwise it
            // starts at the destination with the destination runway.
            if (flightSpecification.ALT2 != null && !string.IsNullOrEmpty(FLT.ATCA2))
            {
                IAirport routeToAlt2StartPoint = flightSpecification.DestinationAirport;
                string routeToAlt2RunwayIdentifier = FLT.DestinationRunway;

                if (FLT.NONJAR)
                {  
                    routeToAlt2StartPoint = flightSpecification.ALT1;
                    routeToAlt2RunwayIdentifier = FLT.ALT1Runway;
                }

                var alt2ArrivalTime = flightSpecification.EstimatedArrivalTime == DateTime.MinValue
                    ? flightSpecification.DepartureTime
                    : flightSpecification.EstimatedArrivalTime;

                var atc2FlightRoute =
                    flightSpecification.ALT2FlightRouteController.CreateFlightRoute(
                        EFlightRule.GetFlightRules(SpecificRouteType.Alternate2, flightSpecification), FLT.ATCA2);
                atc2FlightRoute.RouteSource = ERouteSource.CustomRouteSource;

                if (!String.IsNullOrEmpty(FLT.DEPALT2Id) && FLT.DEPTYPEALT2 == FLTFile.DepType.MAP)
                {
                    var missedApproachWrapper =
                        GetMissedApproach(routeToAlt2StartPoint, alt2ArrivalTime, FLT.DEPALT2Id,
                            routeToAlt2RunwayIdentifier);
                    var missedApproachSource =
                        FlightRouteExtensionMethods.GetSIDSource(missedApproachWrapper, FLT.DEPALT2Source);
                    atc2FlightRoute.SetSID(missedApproachWrapper, missedApproachSource);
                }
                else
                {
                    var sidStarWrapper =
                        GetSID(routeToAlt2StartPoint, alt2ArrivalTime, atc2FlightRoute, FLT.DEPALT2Id,
                            routeToAlt2RunwayIdentifier);
                    var sidSource = FlightRouteExtensionMethods.GetSIDSource(sidStarWrapper, FLT.DEPALT2Source);
                    atc2FlightRoute.SetSIDWithSource(sidStarWrapper, sidSource);
                }

                // The STAR and approach are always looked up at ALT2 with the ALT2 runway,
                // whichever start point was chosen.
                var sidStarEnd = GetSTAR(flightSpecification.ALT2, alt2ArrivalTime, atc2FlightRoute, FLT.STARALT2Id,
                    FLT.ALT2Runway);
                var sidEndSource = FlightRouteExtensionMethods.GetSTARSource(sidStarEnd, FLT.STARALT2Source);
                atc2FlightRoute.SetSTARWithSource(sidStarEnd, sidEndSource);

                if (!string.IsNullOrEmpty(FLT.ApproachALT2Id) &&
                    ShouldApproachBeFoundFromFltApproachId(flightSpecification.ALT2, atc2FlightRoute,
                        FLT.ApproachALT2PathIdentifier))
                {
                    var approachSidStarWrapper =
                        GetApproach(flightSpecification.ALT2, alt2ArrivalTime,
                            atc2FlightRoute, atc2FlightRoute.STAR, shouldApproachAlwaysBeConnected,
                            FLT.ApproachALT2Id, FLT.ALT2Runway, true, FLT.ApproachALT2PathIdentifier);
                    atc2FlightRoute.Approach = approachSidStarWrapper;
                }

                // The same custom-or-company choice as for ALT1 applies. The ALT2 level set
                // earlier is copied onto the result before the route is resolved.
                var createDefaultDepToAltRangeAlt2 = true;

                if (string.IsNullOrEmpty(FLT.Alt2RouteId))
                {
                    flightSpecification.ALT2Route =
                        flightSpecification.ALT2FlightRouteController.CreateCustomFlightRoute(atc2FlightRoute,
                            FLT.ATCA2, createDefaultDepToAltRangeAlt2);
                }
                else
                {
                    flightSpecification.ALT2Route = flightSpecification.ALT2FlightRouteController
                        .CreateCompanyFlightRoute(atc2FlightRoute, FLT.Alt2RouteId, FLT.Alt2RouteName,
                            "", FLT.Alt2RouteRemark, createDefaultDepToAltRangeAlt2);
                }

                if (flightSpecification.ALT2Route != null)
                    flightSpecification.ALT2Route.FlightLevel = flightSpecification.FlightlevelAlt2;

                SetResolvedRoute(flightSpecification, flightSpecification.ALT2Route);
            }
            else
            {
                flightSpecification.ALT2Route = null;
            }

            // The departure alternate leg runs from the departure airport to DALT. All its
            // procedure lookups use the departure time rather than an arrival time.
            if (flightSpecification.DALT != null && !String.IsNullOrEmpty(FLT.ATCDALT))
            {
                if (!String.IsNullOrEmpty(FLT.ATCDALT))
                {
                    var dAltFlightRoute =
                        flightSpecification.DALTFlightRouteController.CreateFlightRoute(
                            EFlightRule.GetFlightRules(SpecificRouteType.TakeOffAlternate, flightSpecification), FLT.ATCDALT);
                    dAltFlightRoute.RouteSource = ERouteSource.CustomRouteSource;
                    // The route is stored on the specification first, because the SID, STAR and
                    // approach below are set directly on flightSpecification.DALTRoute.
                    flightSpecification.DALTRoute = dAltFlightRoute;
                }

                var sidStarWrapper =
                    GetSID(flightSpecification.DepartureAirport, flightSpecification.DepartureTime,
                        flightSpecification.DALTRoute, FLT.DEPTOALTId, FLT.DepartureRunway);
                var sidSource = FlightRouteExtensionMethods.GetSIDSource(sidStarWrapper, FLT.DEPTOALTSource);
                flightSpecification.DALTRoute.SetSIDWithSource(sidStarWrapper, sidSource);
                var sidStarEnd = GetSTAR(flightSpecification.DALT, flightSpecification.DepartureTime,
                    flightSpecification.DALTRoute, FLT.STARTOALTId, FLT.TOALTRunway);
                var sidEndSource = FlightRouteExtensionMethods.GetSTARSource(sidStarEnd, FLT.STARTOALTSource);
                flightSpecification.DALTRoute.SetSTARWithSource(sidStarEnd, sidEndSource);
                if (!string.IsNullOrEmpty(FLT.ApproachTOALTId) &&
                    ShouldApproachBeFoundFromFltApproachId(flightSpecification.DALT, flightSpecification.DALTRoute,
                        FLT.ApproachTOALTPathIdentifier))
                {
                    var departureSidStarWrapper =
                        GetApproach(flightSpecification.DALT, flightSpecification.DepartureTime,
                            flightSpecification.DALTRoute, flightSpecification.DALTRoute.STAR,
                            shouldApproachAlwaysBeConnected, FLT.ApproachTOALTId, FLT.TOALTRunway, true,
                            FLT.ApproachTOALTPathIdentifier);
                    flightSpecification.DALTRoute.Approach = departureSidStarWrapper;
                }

                // FLDALT is applied again here, after the route exists, and the resulting level is
                // then copied onto the DALT route.
                if (!string.IsNullOrEmpty(FLT.FLDALT))
                {
                    int flDAlt = 0;
                    if (int.TryParse(FLT.FLDALT, out flDAlt))
                    {
                        flightSpecification.SetFlightLevelDAlt(flDAlt, EFlightLevelSource.ByExternalData);
                    }
                }

                if (flightSpecification.DALTRoute != null)
                    flightSpecification.DALTRoute.FlightLevel = flightSpecification.FlightlevelDAlt;

                // The extra distances are whole numbers. Text that does not parse stores 0,
                // because int.TryParse sets the out variable to 0 on failure.
                if (!string.IsNullOrEmpty(FLT.AdditionalDEPTODistance))
                {
                    int additionalDepartToAltDist = 0;
                    int.TryParse(FLT.AdditionalDEPTODistance, out additionalDepartToAltDist);
                    flightSpecification.AdditionalDEPTOALTDistance = additionalDepartToAltDist;
                }

                if (!string.IsNullOrEmpty(FLT.AdditionalSTARTODistance))
                {
                    int additionalStarToAltDist = 0;
                    int.TryParse(FLT.AdditionalSTARTODistance, out additionalStarToAltDist);
                    flightSpecification.AdditionalSTARTOAltDistance = additionalStarToAltDist;
                }
            }
            else
            {
                flightSpecification.DALTRoute = null;
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingStandardAlternateATCRoutes,
                FlightSpecificationErrorTexts.ErrorSettingStandardAlternateATCRoutes);

            // Each standard alternate in the file gets its own route controller, from the
            // destination to the airport found by ICAO code. Each route is a custom route built
            // from its text, with false passed for the range flag. All of them share one
            // instrument-rules object. The specification's list is replaced only when the file has
            // at least one entry.
            if (FLT.StandardAlternateATCRouteList != null && FLT.StandardAlternateATCRouteList.Any())
            {
                var standardAlternateRouteList = new List<IEFlightRoute>();
                var flightRule = new EInstrumentalFlightRules();
                foreach (var altAirport in FLT.StandardAlternateATCRouteList)
                {
                    var destination = GetAirportManagerInstance(flightSpecification.DepartureTime)
                        .GetAirportByICAO(altAirport.ICAOCode);
                    var newflightRoute =
                        ASRoute.FlightRouteController.FlightRouteControllerFactoryLocator.ControllerFactory
                            .CreateFlightRouteController(flightSpecification.User, flightSpecification.DepartureTime,
                                flightSpecification.DestinationAirport, destination)
                            .CreateCustomFlightRoute(flightRule, altAirport.ATCRoute, false);
                    int fLevel;
                    // The flight level is set only when numeric. The route source short name and
                    // the distance in nautical miles are copied as given.
                    if (int.TryParse(altAirport.FlightLevel, out fLevel))
                    {
                        newflightRoute.FlightLevel = fLevel;
                    }

                    newflightRoute.RouteSource.ShortName = altAirport.RouteSource;

                    newflightRoute.RouteDistance =
                        ASLength.Create(new NauticalMile(), altAirport.Distance);

                    standardAlternateRouteList.Add(newflightRoute);
                }

                flightSpecification.StandardAlternateATCRouteList = standardAlternateRouteList;
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult, FlightSpecificationErrorCode.ErrorSettingSID,
                FlightSpecificationErrorTexts.ErrorSettingSID);

            if (flightSpecification.DepartureAirport != null && flightSpecification.FlightRoute != null)
            {
                // The main-route SID is resolved from the file's SID id and departure runway. It
                // is merged into the route's ATC items only when a SID is found.
                var sidStarWrapper = GetSID(flightSpecification, FLT.SIDId, FLT.DepartureRunway);
                var sidSource = FlightRouteExtensionMethods.GetSIDSource(sidStarWrapper, FLT.SIDSource);
                if (sidStarWrapper != null)
                {
                    flightSpecification.DestinationFlightRouteController
                        .UpdateATCRouteItemsWithDepartureProcedure(
                            flightSpecification.FlightRoute, sidStarWrapper, sidSource);
                }
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult, FlightSpecificationErrorCode.ErrorSettingSTAR,
                FlightSpecificationErrorTexts.ErrorSettingSTAR);

            if (flightSpecification.DestinationAirport != null && flightSpecification.FlightRoute != null)
            {
                // The STAR result and its source are passed to the controller without a null
                // check.
                var starFlightRoute = GetSTAR(flightSpecification, FLT.STARId, FLT.DestinationRunway);
                var starSource = FlightRouteExtensionMethods.GetSTARSource(starFlightRoute, FLT.STARSource);
                flightSpecification.DestinationFlightRouteController.UpdateATCRouteItemsWithArrivalProcedure(
                    flightSpecification.FlightRoute, starFlightRoute, starSource);
            }



            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingUseSIDSTARInATC,
                FlightSpecificationErrorTexts.ErrorSettingUseSIDSTARInATC);

            // The file's flags decide whether SID and STAR appear in the ATC route only for crew
            // briefing flights that are not in AutoUpload mode. All other cases use the user's
            // setting for the combined flag and the helper rules for SID and STAR separately.
            if (flightListSourceEnum == FlightListSource.CrewBriefing &&
                GetCalculationMode(FLT) != PPSCalculationMode.AutoUpload)
            {
                flightSpecification.IncludeSIDSTARInATCRoute = FLT.IncludeSIDSTARInATCRoute;
                flightSpecification.IncludeSIDInATCRoute = FLT.IncludeSIDInATCRoute;
                flightSpecification.IncludeSTARInATCRoute = FLT.IncludeSTARInATCRoute;
            }
            else
            {
                flightSpecification.IncludeSIDSTARInATCRoute =
                    ASConfiguration.EApplication.UserInstance(m_user).UserSettings.IncludeSIDSTARInATC;
                flightSpecification.IncludeSIDInATCRoute =
                    ShouldIncludeSIDInATCRoute(flightSpecification);
                flightSpecification.IncludeSTARInATCRoute =
                    ShouldIncludeSTARInATCRoute(flightSpecification);
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult, FlightSpecificationErrorCode.ErrorSettingApproach,
                FlightSpecificationErrorTexts.ErrorSettingApproach);

            // A main-route approach is looked up only when the file gives an id and both the
            // destination and the route exist. The STAR already set on the route is passed along,
            // and the runway argument is an empty string.
            if (!String.IsNullOrEmpty(FLT.ApproachId))
            {
                if (flightSpecification.DestinationAirport != null && flightSpecification.FlightRoute != null)
                {
                    if (ShouldApproachBeFoundFromFltApproachId(flightSpecification.DestinationAirport,
                            flightSpecification.FlightRoute, FLT.ApproachPathIdentifier))
                    {
                        //There are some XML FLT Files that has the runway ID here, but does never set the RunwayIdentifier. 
                        //Hence the hack below
                        var approachSidStarWrapper = GetApproach(flightSpecification,
                            flightSpecification.FlightRoute.STAR, shouldApproachAlwaysBeConnected, FLT.ApproachId,
                            "", true, FLT.ApproachPathIdentifier);
                        flightSpecification.FlightRoute.Approach = approachSidStarWrapper;
                    }
                }
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingAdequateAirports,
                FlightSpecificationErrorTexts.ErrorSettingAdequateAirports);

            // Adequate airports, driftdown airports and single engine data each run as their own
            // stage, with an early return on error.
            InitializeAdequateAirports(FLT, flightSpecification, ref errorResult);

            if (errorResult.ErrorOccurred)
            {
                return flightSpecification;
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingDriftdownAirports,
                FlightSpecificationErrorTexts.ErrorSettingDriftdownAirports);

            InitializeDriftdownAirports(FLT, flightSpecification, ref errorResult);

            if (errorResult.ErrorOccurred)
            {
                return flightSpecification;
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingSingleEngineOpsData,
                FlightSpecificationErrorTexts.ErrorSettingSingleEngineOpsData);

            InitializeSingleEngineOpsData(FLT, flightSpecification, ref errorResult);

            if (errorResult.ErrorOccurred)
            {
                return flightSpecification;
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorInitializingCrew,
                FlightSpecificationErrorTexts.ErrorInitializingCrew);

            // Crew is initialized, with the recalc input, before the user-specified dry operating
            // mass and the load stages.
            InitializeCrew(FLT, flightSpecification, recalcFlight, ref errorResult);

            if (errorResult.ErrorOccurred)
            {
                return flightSpecification;
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorInitializingUserspecifiedDOM,
                FlightSpecificationErrorTexts.ErrorInitializingUserspecifiedDOM);
            if (!String.IsNullOrEmpty(FLT.DryOperatingMassUserSpecified))
            {
                Double domUserSpecified = 0.0;
                // A user-specified dry operating mass is stored in pounds only when it parses and
                // is above zero. "0" or a negative value leaves the property unset.
                if (parsePPSDouble(FLT.DryOperatingMassUserSpecified, out domUserSpecified) && domUserSpecified > 0.0)
                {
                    flightSpecification.DryOperatingMassUserSpecified =
                        ASMass.Create<Pound>(domUserSpecified);
                }
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorInitializingCargoLuggage,
                FlightSpecificationErrorTexts.ErrorInitializingCargoLuggage);

            // Cargo and luggage are loaded before passengers. The debug logs around InitializePAX
            // record total cargo weight, so any cargo change made by the passenger stage shows up
            // in the log.
            InitializeCargoLuggage(FLT, flightSpecification, flightListSourceEnum, recalcFlight, ref errorResult);

            if (errorResult.ErrorOccurred)
            {
                return flightSpecification;
            }

            ASLogManager.Instance.GetLogger(GetType()).DebugFormat("Before initializing pax, cargo is {0}",
                flightSpecification.AircraftState.Structure.CargoCompartmentList.TotalCargoLuggageWeight());

            // Passengers are initialized only while the shared m_HasPaxBeenInitialized field is
            // false. When it is already true, this stage, its stage code and both logs are
            // skipped.
            if (!m_HasPaxBeenInitialized)
            {
                SetErrorResultErrorCodeAndErrorString(ref errorResult,
                    FlightSpecificationErrorCode.ErrorInitializingPax,
                    FlightSpecificationErrorTexts.ErrorInitializingPax);
                InitializePAX(FLT, flightSpecification, flightListSourceEnum, recalcFlight, ref errorResult);

                if (errorResult.ErrorOccurred)
                {
                    return flightSpecification;
                }

                ASLogManager.Instance.GetLogger(GetType()).DebugFormat("After initializing pax, cargo is {0}",
                    flightSpecification.AircraftState.Structure.CargoCompartmentList.TotalCargoLuggageWeight());
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingAutoManualStatus,
                FlightSpecificationErrorTexts.ErrorSettingAutoManualStatus);

            // AutoManual is copied only when non-empty.
            if (!String.IsNullOrEmpty(FLT.AutoManual))
                flightSpecification.AutoManual = FLT.AutoManual;

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingUniqueId,
                FlightSpecificationErrorTexts.ErrorSettingUniqueId);

            // Unlike Gufi, these ids use Guid.Parse, which throws FormatException on malformed
            // text; errorResult then names the unique id or schedule guid stage. A valid UniqueId
            // overwrites the id given to the constructor.
            if (!String.IsNullOrEmpty(FLT.UniqueId))
            {
                flightSpecification.UniqueId = Guid.Parse(FLT.UniqueId);
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingScheduleGuid,
                FlightSpecificationErrorTexts.ErrorSettingScheduleGuid);

            if (!string.IsNullOrEmpty(FLT.SchGuid))
            {
                flightSpecification.SchGuid = Guid.Parse(FLT.SchGuid);
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingScheduleInteger,
                FlightSpecificationErrorTexts.ErrorSettingScheduleInteger);

            // A non-numeric schedule flight id is ignored silently. ExternalFlightId is copied
            // unconditionally below.
            if (!String.IsNullOrEmpty(FLT.ScheduleFlightId))
            {
                int scheduleFlightIdentifier;
                if (int.TryParse(FLT.ScheduleFlightId, out scheduleFlightIdentifier))
                {
                    flightSpecification.ScheduleFlightId = scheduleFlightIdentifier;
                }
            }

            flightSpecification.ExternalFlightId = FLT.ExternalFlightId;

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingPassthroughValuesFromCustomer,
                FlightSpecificationErrorTexts.ErrorSettingPassthroughValuesFromCustomer);

            // Each pass-through entry has the form key;value. The key has "PT-" removed wherever
            // it appears, so "PT-GATE;B12" becomes key "GATE" with value "B12", and any text after
            // a second semicolon is dropped. A new list is created only when the file has entries.
            if (FLT.PassThroughDataList != null && FLT.PassThroughDataList.Any())
            {
                flightSpecification.PassThroughDataList = new List<IEPassThroughData>();
                foreach (var passThroughString in FLT.PassThroughDataList)
                {
                    var pair = passThroughString.Split(';');
                    flightSpecification.PassThroughDataList.Add(new EPassThroughData(pair[0].Replace("PT-",""), pair[1]));
                }
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult, FlightSpecificationErrorCode.ErrorSettingFuelParameters,
                FlightSpecificationErrorTexts.ErrorSettingFuelParameters);

        // Approach fuels, minimum alternate fuel and final reserve mass are in pounds. The
        // additional reserve is given both in pounds and in minutes. Each value is applied only
        // when it parses, so bad text leaves that property as it was.
        if (!String.IsNullOrEmpty(FLT.DestApproachFuel))
            {
                Double destApproachFuel = 0.0;
                if (parsePPSDouble(FLT.DestApproachFuel, out destApproachFuel))
                {
                    flightSpecification.DestinationApproachFuel =
                        ASMass.Create<Pound>(destApproachFuel);
                }
            }

        if (!String.IsNullOrEmpty(FLT.AltApproachFuel))
            {
                Double altApproachFuel = 0.0;
                if (parsePPSDouble(FLT.AltApproachFuel, out altApproachFuel))
                {
                    flightSpecification.AlternateApproachFuel =
                        ASMass.Create<Pound>(altApproachFuel);
                }
            }

        if (!String.IsNullOrEmpty(FLT.MinAltFuel))
            {
                Double minAltFuel = 0.0;
                if (parsePPSDouble(FLT.MinAltFuel, out minAltFuel))
                {
                    flightSpecification.MininimumAlternateFuel =
                        ASMass.Create<Pound>(minAltFuel);
                }
            }

        if (!String.IsNullOrEmpty(FLT.AdditionalFuelInLbs))
            {
                Double addFuelV = 0.0;
                if (parsePPSDouble(FLT.AdditionalFuelInLbs, out addFuelV))
                {
                    flightSpecification.ReserveFuelSpecification.AdditionalReserveMass = ASMass.Create<Pound>(addFuelV);
                }
            }

        if (!String.IsNullOrEmpty(FLT.AdditionalFuelInMin))
            {
                Double addTimeV = 0.0;
                if (parsePPSDouble(FLT.AdditionalFuelInMin, out addTimeV))
                {
                    flightSpecification.ReserveFuelSpecification.AdditionalReserveTime = ASTime.Create<Minute>(addTimeV);
                }
            }

        if (!String.IsNullOrEmpty(FLT.FinalFuelInLbs))
            {
                Double finalFuelV = 0.0;
                if (parsePPSDouble(FLT.FinalFuelInLbs, out finalFuelV))
                {
                    flightSpecification.ReserveFuelSpecification.FinalReserveMass = ASMass.Create<Pound>(finalFuelV);
                }
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingTaxiOutTime,
                FlightSpecificationErrorTexts.ErrorSettingTaxiOutTime);
            // The four taxi values go to their own update methods in a fixed order, each with its
            // own stage code. Each one can end the conversion through errorResult.
            UpdateTaxiOutTime(FLT.TaxiOutTime, flightSpecification, ref errorResult);
            if (errorResult.ErrorOccurred)
            {
                return flightSpecification;
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingTaxiInTime, FlightSpecificationErrorTexts.ErrorSettingTaxiInTime);
            UpdateTaxiInTime(FLT.TaxiInTime, flightSpecification, ref errorResult);
            if (errorResult.ErrorOccurred)
            {
                return flightSpecification;
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingTaxiOutFuel,
                FlightSpecificationErrorTexts.ErrorSettingTaxiOutFuel);
            UpdateTaxiOutFuel(FLT.TaxiOutFuel, flightSpecification, ref errorResult);
            if (errorResult.ErrorOccurred)
            {
                return flightSpecification;
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingTaxiInFuel, FlightSpecificationErrorTexts.ErrorSettingTaxiInFuel);
            UpdateTaxiInFuel(FLT.TaxiInFuel, flightSpecification, ref errorResult);
            if (errorResult.ErrorOccurred)
            {
                return flightSpecification;
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingContingencyFuel,
                FlightSpecificationErrorTexts.ErrorSettingContingencyFuel);

            // The contingency inputs are read from the file once here. Empty strings leave the
            // integers at 0 silently. Unparseable text logs a warning and also ends at 0, because
            // Int32.TryParse writes 0 on failure.
            var minContigencyFuelString = FLT.MinContigencyFuel;
            var contigencyPercentageString = FLT.ContigencyPercentage;
            var calculateContigencyoAlternates = FLT.CalculateContigencyToAlternates;
            var includeContigencyTime = FLT.IncludeContigencyTimeInEndurance;
            var contingencyFuelIsFixed = FLT.ContingencyFuelIsFixed;
            var contigencyMinutesAsString = FLT.ContigencyMinutes;
            var contingencyMinutesIsLesser = FLT.ContingencyMinutesIsLesser;
            int contigencyMinuteInt = 0;
            int minContigencyFuel = 0;
            int contingencyPercentage = 0;


            if (!String.IsNullOrEmpty(minContigencyFuelString))
            {
                if (!Int32.TryParse(minContigencyFuelString, out minContigencyFuel))
                {
                    ASLogManager.Instance.GetLogger(GetType()).WarningFormat(
                        "Unable to parse min contingency fuel string: {0}",
                        minContigencyFuelString);
                }
            }

        if (!String.IsNullOrEmpty(contigencyPercentageString))
            {
                if (!Int32.TryParse(contigencyPercentageString, out contingencyPercentage))
                {
                    ASLogManager.Instance.GetLogger(GetType()).WarningFormat(
                        "Unable to parse contingency percentage string: {0}",
                        contigencyPercentageString);
                }
            }

        if (!String.IsNullOrEmpty(contigencyMinutesAsString))
            {
                if (!Int32.TryParse(contigencyMinutesAsString, out contigencyMinuteInt))
                {
                    ASLogManager.Instance.GetLogger(GetType()).WarningFormat(
                        "Unable to parse contingency minutes string: {0}",
                        contigencyMinutesAsString);
                }

            }
            else
            {
                ASLogManager.Instance.GetLogger(GetType()).Warning(
                    "No contingency percentage specified");
            }

        // When both minimum fuel and percentage are 0, the aircraft's reserve text is parsed
        // instead of the file values. This is the route reserve normally, or the DPP route and DPP
        // alternate reserves when reduced contingency fuel is active. The spec is replaced only
        // when that parse succeeds. Example: min "0" with percentage "5" skips this branch and
        // builds a spec with 5 percent and zero minimum fuel.
        if (minContigencyFuel == 0 && contingencyPercentage == 0)
            {
                if (!flightSpecification.IsReducedContingencyFuel)
                {
                    EContingencyFuelSpecification contigencySpec = null;
                    if (EContingencyFuelSpecification.TryParse(
                            (flightSpecification.Aircraft as EAircraft).RouteReserve,
                            flightSpecification.AircraftType.WeightUnit, out contigencySpec))
                    {
                        flightSpecification.ContigencySpecification = contigencySpec;
                    }
                }
                else
                {
                    EContingencyFuelSpecification contigencySpec = null;
                    if (EDPPContigencyFuelSpecification.TryParse((flightSpecification.Aircraft as EAircraft).DPPRouteReserve,
                            (flightSpecification.Aircraft as EAircraft).DPPAltRouteReserve,
                            flightSpecification.Aircraft.Type.WeightUnit, out contigencySpec))
                    {
                        flightSpecification.ContigencySpecification = contigencySpec;
                    }
                }
            }
            else
            {
                if (!flightSpecification.IsReducedContingencyFuel)
                {
                    // File values build the spec, with the minimum fuel expressed in the aircraft
                    // type's weight unit.
                    flightSpecification.ContigencySpecification = new EContingencyFuelSpecification()
                    {
                        ContigencyPercentage = contingencyPercentage,
                        MinimumContingencyFuel =
                            ASMass.Create((double)minContigencyFuel,
                                flightSpecification.Aircraft.Type.WeightUnit),
                        IncludeContigencencyToAlternates = calculateContigencyoAlternates,
                        IncludeContigencyFuelInEndurance = includeContigencyTime,
                        ContingencyFuelIsFixed = contingencyFuelIsFixed,
                        ContingencyMinutesIsLesser = contingencyMinutesIsLesser,
                        ContigencyMinutes = contigencyMinuteInt
                    };
                }
                else
                {
                    // The reduced variant also reads the percentage to the DPP alternate. It is
                    // parsed even when null or empty, in which case a warning is logged and 0 is
                    // used.
                    string ContigencyPercentageToDPPAlternateString = FLT.ContingencyPercentageToDPPAlternate;

                    int tempConingencyToDPPAlternate = 0;
                    if (!Int32.TryParse(ContigencyPercentageToDPPAlternateString, out tempConingencyToDPPAlternate))
                    {
                        ASLogManager.Instance.GetLogger(GetType()).WarningFormat(
                            "Unable to parse DPP cont percentage string: {0}",
                            ContigencyPercentageToDPPAlternateString);
                    }

                    flightSpecification.ContigencySpecification = new EDPPContigencyFuelSpecification()
                    {
                        ContigencyPercentage = contingencyPercentage,
                        MinimumContingencyFuel =
                            ASMass.Create((double)minContigencyFuel,
                                flightSpecification.Aircraft.Type.WeightUnit),
                        IncludeContigencencyToAlternates = calculateContigencyoAlternates,
                        IncludeContigencyFuelInEndurance = includeContigencyTime,
                        ContingencyFuelIsFixed = contingencyFuelIsFixed,
                        ContigencyPercentageToDPPAlternate = tempConingencyToDPPAlternate,
                        ContingencyMinutesIsLesser = contingencyMinutesIsLesser,
                        ContigencyMinutes = contigencyMinuteInt
                    };
                }
            }

            // Both helpers run after ContigencySpecification has been chosen above.
            InitializeContingencyFuelSettings(flightSpecification, FLT);
            InitializeRCFFuelSettings(flightSpecification, FLT);

            // These are plain flag copies from the file. UseNONJARCalculation takes the same
            // NONJAR flag that chose the ALT2 start point above.
            flightSpecification.UseSpecifiedATCRoutingForFiling = FLT.UseSpecifiedATCRoutingForFiling;
            flightSpecification.DisableFuelChecks = FLT.DisableFuelChecks;
            flightSpecification.FuelCheckAtLeastEvery = FLT.FuelCheckAtLeastEvery;
            flightSpecification.UseNONJARCalculation = FLT.NONJAR;
            flightSpecification.DisableETOPS_E_ENT_E_EXT = FLT.DisableETOPS_E_ENT_E_EXT;
            flightSpecification.DisableETPPoints = FLT.DisableETPPoints;

            flightSpecification.ShouldAlternate2BeUsedAsInfoOnly = FLT.UseALT2AsInfoOnly;

            flightSpecification.ShouldUseIsolatedAerodromeProcedure = FLT.UseIsolatedAerodromeProcedure;

            // AFTN addresses are blank-separated. Each token that passes ICAO verification is
            // added, and other tokens, including empty ones from double blanks, are skipped. The
            // collection is created on the first valid address, so it stays null when no address
            // is valid.
            if (!String.IsNullOrEmpty(FLT.AFTNAddresses))
            {
                foreach (var aftnAddressString in FLT.AFTNAddresses.Split(' '))
                {
                    if (ICAOAFTNAddress.VerifyICAOAFTNAddress(aftnAddressString))
                    {
                        var aftnaddress = new EAFTNAddress(aftnAddressString);
                        if (flightSpecification.UserSpecifiedAFTNAdresses == null)
                        {
                            flightSpecification.UserSpecifiedAFTNAdresses = new AFTNAddressesCollection();
                        }

                        flightSpecification.UserSpecifiedAFTNAdresses.Add(aftnaddress);
                    }
                }
            }

            // Deselected addresses go into the same collection, after the selected ones, with
            // ShouldFileTo set to false. An address named in both lists is added twice, once of
            // each kind.
            if (!String.IsNullOrEmpty(FLT.DeselectedAFTNAddresses))
            {
                foreach (var aftnAddressString in FLT.DeselectedAFTNAddresses.Split(' '))
                {
                    if (ICAOAFTNAddress.VerifyICAOAFTNAddress(aftnAddressString))
                    {
                        var aftnaddress = new EAFTNAddress(aftnAddressString);
                        aftnaddress.ShouldFileTo = false;
                        if (flightSpecification.UserSpecifiedAFTNAdresses == null)
                        {
                            flightSpecification.UserSpecifiedAFTNAdresses = new AFTNAddressesCollection();
                        }

                        flightSpecification.UserSpecifiedAFTNAdresses.Add(aftnaddress);
                    }
                }
            }

            // Null free texts become empty strings.
            flightSpecification.OfpFreeTextPart1 = FLT.Freetext1 ?? "";
            flightSpecification.OfpFreeTextPart2 = FLT.Freetext2 ?? "";
            flightSpecification.OfpFreeTextPart3 = FLT.Freetext3 ?? "";

            if (!string.IsNullOrEmpty(FLT.RWATLR))
            {
                flightSpecification.RWATLR = FLT.RWATLR;
            }

            // A driftdown report carried in the file is stored as the terrain analysis result,
            // with its state set to old.
            if (!string.IsNullOrEmpty(FLT.Driftdown))
            {
                flightSpecification.EnrouteTerrainAnalysisReport =
                    new EnrouteTerrainAnalysisResult()
                    {
                        Report = FLT.Driftdown,
                        State = EnrouteTerrainAnalysisResultStateTypes.old
                    };
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingRCFAirports,
                FlightSpecificationErrorTexts.ErrorSettingRCFAirports);

            // RCF airports are initialized late, after the fuel and contingency settings, with an
            // early return on error.
            InitializeRCFAirports(FLT, flightSpecification, recalcFlight, ref errorResult);

            if (errorResult.ErrorOccurred)
            {
                return flightSpecification;
            }

            flightSpecification.ShouldCarryMaxCargo = FLT.ShouldCarryMaxLoad;
            flightSpecification.AllowCargoOffLoad = FLT.AllowCargoOffLoad;

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingPDPPlanning,
                FlightSpecificationErrorTexts.ErrorSettingPDPPlanning);

            // PDP planning is the last stage that can end the conversion through errorResult.
            InitializePDPPlanning(FLT, flightSpecification, ref errorResult);

            if (errorResult.ErrorOccurred)
            {
                return flightSpecification;
            }

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingMaxTakeOffMass,
                FlightSpecificationErrorTexts.ErrorSettingMaxTakeOffMass);

            // The take-off and landing limits and the route to destination are taken from the
            // standard aircraft configuration. These three steps have no early return.
            flightSpecification.TakeOffMassLimitACConfig =
                GetStandardMTOMFromStandardAircraftConfiguration(flightSpecification);

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingMaxLandingMass,
                FlightSpecificationErrorTexts.ErrorSettingMaxLandingMass);

            flightSpecification.LandingMassLimitACConfig =
                GetStandardMLMFromStandardAircraftConfiguration(flightSpecification);

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorSettingStandardRouteToDestination,
                FlightSpecificationErrorTexts.ErrorSettingStandardRouteToDestination);

            flightSpecification.RouteToDestination =
                GetStandardRouteToDestinationFromStandardAircraftConfiguration(flightSpecification);

            SetErrorResultErrorCodeAndErrorString(ref errorResult, FlightSpecificationErrorCode.ErrorSettingLocalTime,
                FlightSpecificationErrorTexts.ErrorSettingLocalTime);

            // Local airport times are created only when SetLocalTimeForAirports returns true.
            if (flightSpecification != null &&
                SetLocalTimeForAirports(flightSpecification))
            {
                ASLocalTimeAdapter localtimeAdapter = new ASLocalTimeAdapter();
                localtimeAdapter.CreateLocalTimeForAirports(flightSpecification);
            }

            flightSpecification.IsConstructionFromCBFlightInProgress = false;

            // Success resets the stage code to NotSet, so the last stage no longer appears as a
            // source of error.
            SetErrorResultErrorCodeAndErrorString(ref errorResult, FlightSpecificationErrorCode.NotSet,
                FlightSpecificationErrorTexts.NotSet);

            // Elapsed wall-clock seconds of the full conversion, logged only on this successful
            // path.
            var time = (DateTime.Now - start).TotalSeconds;
            ASLogManager.Instance.GetLogger(GetType()).InfoFormat("PPS-4981 ToFlightSpec end - {0}s", time);
            return flightSpecification;
        }
    }
}
