/*
 * Turns one scheduled flight record into a fully populated EFlightSpecification for the user given
 * to the constructor. ToFlightSpec runs a fixed chain of steps: times, airports, runways,
 * aircraft, type of flight, flight levels, flight and callsign numbers, aircraft configuration,
 * fuel, flight rules, route with SID, STAR and approach, crew, load, passengers and identifiers.
 * Before each step it writes a code and text into the caller's errorResult, so a failure, whether
 * flagged through ErrorOccurred or thrown, carries the label of the step in progress. The order
 * matters: airports come before runways and flight levels, the aircraft before configuration and
 * flight rules, the departure procedure before the arrival procedure, and the load before the
 * passengers. The m_StandardACConfiguration field is refreshed during each ToFlightSpec call and
 * later read by the standard cargo, payload and pax helpers.
 */
#region

using System;
using System.Globalization;
using System.Linq;
using ASConfiguration;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.Entity.FlightLoad;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightSpecificationErrorHandling;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASFlight.Mediator.Adapters;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASRoute.Mediator;
using SelnoTix.Domain.Crew;
using SelnoTix.Domain.Crew.Entity;
using SelnoTix.NavigationDatabase;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using ASInterfaces.UserInterfaces;
using ConfigurationUtilities;
using ASDocumentUpload;

#endregion

/// <summary>
/// The namespace ASUploadScheduleFlight.Manager is not only used as a namespace, but also as a name for a folder (directory).
/// </summary>
namespace SelnoTix.Domain.ASUploadScheduleFlight.Manager
{
    public partial class MFlightScheduleLoader
    {
        /// <summary>
        /// Format for the exception thrown by IsUserAirportValid: {0} is the airport identifier and
        /// {1} is the current error text, which ends up at the front of the message.
        /// </summary>
        private const string m_UserAirportNotValidMessage = "{1}User airport {0} invalid - Missing FIR Icao code - DataEditor -> USERAPT";
        /// <summary>
        /// User whose application instance supplies the repositories, settings and managers; it is
        /// also assigned to every specification built here.
        /// </summary>
        private readonly IUser m_user;
        /// <summary>
        /// Stays null when the user's RouteManager is not an MRouteManager.
        /// </summary>
        private MCompanyRouteRepository m_CompanyRouteRepository;
        /// <summary>
        /// Looked up once in the constructor; initializeAircraft resolves both flight.Acft and
        /// flight.CbAcft through it.
        /// </summary>
        private IMAircraftRepository m_aircraftRepository;

        /// <summary>
        /// Set by ToFlightSpec just before the aircraft configuration step and read by the
        /// GetStandard… helpers, so those helpers reflect the current flight only after that point;
        /// the value carries over between calls on the same loader.
        /// </summary>
        private IEDefaultAircraftConfiguration m_StandardACConfiguration;
        private bool useStandardLuggage = false;

        /// <summary>
        /// Binds the loader to one user: the aircraft and company route repositories are resolved
        /// here once and reused for every flight converted afterwards.
        /// </summary>
        public MFlightScheduleLoader(IUser user)
        {
            m_user = user;
            // Init the aircrartRepository
            m_aircraftRepository = EApplication.UserInstance(user).AircraftManager.GetAircraftRepository();
            m_CompanyRouteRepository = null;

            // The as cast gives null for any other route manager implementation, which leaves
            // m_CompanyRouteRepository null.
            MRouteManager routeManager = EApplication.UserInstance(user).RouteManager as MRouteManager;
            if (routeManager != null)
            {
                m_CompanyRouteRepository = routeManager.GetCompanyRouteRepository(m_user);
            }
        }

        #region ToFlightSpec

        /// <summary>
        /// Returns null as soon as a step sets errorResult.ErrorOccurred, and lets exceptions from
        /// the steps propagate; on success errorResult still holds the last code written
        /// (FuelParameters), so callers should test ErrorOccurred rather than ErrorCode.
        /// nextLegFuel may be null.
        /// </summary>
        public EFlightSpecification ToFlightSpec(IEScheduledFlightAuto flight, ref FlightSpecificationErrorResult errorResult, ASMass nextLegFuel)
        {
            EFlightSpecification flightSpec = new EFlightSpecification(m_user, flight.UniqueGuid);
            flightSpec.DepartureTime = flight.Std;
            // Reset on every call because the loader instance is reused across flights.
            useStandardLuggage = false;
            flightSpec.User = m_user;

            // Make sure that when using a FLT file, the flightlevel will be initialized from it.
            flightSpec.ShouldInitializeFlightlevel = true;

            // Set Departuretime
            errorResult.ErrorCode = FlightSpecificationErrorCode.DepartureTime;
            // Each code and text pair overwrites the previous one, so if the next step fails the
            // caller sees which stage was running.
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingSTD;

            // STA is optional; without it ScheduledTimeOfArrival keeps whatever the new
            // specification starts with.
            if (flight.Sta.HasValue)
            {
                DateTime scheduledTimeOfArrival = flight.Sta.Value;
                long departureTicks = flightSpec.DepartureTime.Ticks;
                long arrivalTicks = scheduledTimeOfArrival.Ticks;

                // An arrival earlier than departure is taken as stamped with the wrong day.
                // Example: departure day D 23:10, arrival given as day D-1 01:20; it is rebuilt as
                // day D 01:20, still earlier, so one day is added, giving day D+1 01:20. Seconds
                // are dropped only on this path; an arrival already later than departure is kept
                // unchanged.
                if (departureTicks > arrivalTicks)
                {
                    scheduledTimeOfArrival = new DateTime(flightSpec.DepartureTime.Year, flightSpec.DepartureTime.Month, flightSpec.DepartureTime.Day,
                                                          scheduledTimeOfArrival.Hour, scheduledTimeOfArrival.Minute, 0);
                    arrivalTicks = scheduledTimeOfArrival.Ticks;

                    // Re-checked because moving the arrival onto the departure day only helps when
                    // its clock time is later than the departure time.
                    if (departureTicks > arrivalTicks)
                    {
                        scheduledTimeOfArrival = scheduledTimeOfArrival.AddDays(1);
                    }
                }

                flightSpec.ScheduledTimeOfArrival = scheduledTimeOfArrival;
            }

            // Init the airports.
            errorResult.ErrorCode = FlightSpecificationErrorCode.Airports;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorInitializingAirports;

            // Airports must exist before runways, flight levels and flight rules, since all of
            // those read the departure, destination and alternate airports.
            InitializeAirports(flight, flightSpec, ref errorResult);

            if (errorResult.ErrorOccurred)
            {
                return null;
            }

            errorResult.ErrorCode = FlightSpecificationErrorCode.RunWays;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorInitializingRunways;

            // Runway lookups match on the airport identifiers set by the previous step.
            initializeRunways(flight, flightSpec, ref errorResult);

            if (errorResult.ErrorOccurred)
            {
                return null;
            }

            // Initialize aircraft.
            errorResult.ErrorCode = FlightSpecificationErrorCode.Aircraft;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorInitializingAircraft;

            // Besides setting ErrorOccurred, a missing aircraft makes initializeAircraft throw, so
            // that case reaches the caller as an exception rather than as a null return.
            initializeAircraft(flight, flightSpec, ref errorResult);

            if (errorResult.ErrorOccurred)
            {
                return null;
            }

            errorResult.ErrorCode = FlightSpecificationErrorCode.ATCTypeOfFlight;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingATCTypeOfFlight;

            // Reads the aircraft set by the previous step; the aircraft's default type of flight
            // is used unless the schedule supplies its own text.
            IEATCTypeOfFlight type = flightSpec.Aircraft.ATCInfo.DefaultTypeOfFlight;

            if (!string.IsNullOrEmpty(flight.TypeOfFlight))
            {
                type = new EATCTypeOfFlight(flight.TypeOfFlight);
            }

            flightSpec.ATCTypeOfFlight = type;

            // Initialize flightlevel.
            errorResult.ErrorCode = FlightSpecificationErrorCode.Flightlevel;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingFlightLevel;

            ASLogManager.Instance.GetLogger(typeof(MFlightScheduleLoader)).DebugFormat("FL of flight is: {0} - CrewBriefing {1}", flight.Fl, flight.CbFl);
            
            // Flight level precedence: the crew briefing level CbFl first, then the FLT level Fl
            // only while the level still reads 0, then the calculator. Example: CbFl "350" gives
            // 350; CbFl "abc" with Fl "330" gives 330; both empty or unparsable leaves 0, and the
            // calculator decides.
            if (!string.IsNullOrEmpty(flight.CbFl))
            {
                int intFl;
                if (int.TryParse(flight.CbFl, out intFl))
                {
                    ASLogManager.Instance.GetLogger(typeof(MFlightScheduleLoader)).Debug("Setting FL of flight to flightlevel specified in CrewBriefing");
                    flightSpec.SetFlightLevel(intFl, EFlightLevelSource.ByExternalData);
                }
            }

            // Skipped whenever the crew briefing value already produced a non-zero level.
            if (flightSpec.Flightlevel == 0 && !string.IsNullOrEmpty(flight.Fl))
            {
                int intFl;
                if (int.TryParse(flight.Fl, out intFl))
                {
                    ASLogManager.Instance.GetLogger(typeof(MFlightScheduleLoader)).Debug("Setting FL of flight to flightlevel specified in the FLT file");
                    flightSpec.SetFlightLevel(intFl, EFlightLevelSource.ByExternalData);
                }
            }

            // Final fallback, computed for the departure to destination leg; the last argument
            // false separates it from the alternate calls below.
            if (flightSpec.Flightlevel == 0)
            {
                ASLogManager.Instance.GetLogger(typeof(MFlightScheduleLoader)).Debug("Setting FL of flight by invoking MFlightLevelCalculator.GetInitialFlightlevel");
                int calculatedFl = MFlightLevelCalculator.GetInitialFlightlevel(flightSpec, flightSpec.DepartureAirport, flightSpec.DestinationAirport, false);
                flightSpec.SetFlightLevel(calculatedFl, EFlightLevelSource.ByCalculator);
            }

            // The first alternate level is calculated for the leg from the destination to ALT1,
            // with true as the last argument.
            if (flightSpec.ALT1 != null)
            {
                ASLogManager.Instance.GetLogger(typeof(MFlightScheduleLoader)).Debug("Setting FLAlt1 of flight by invoking MFlightLevelCalculator.GetInitialFlightlevel");
                int calculatedFlAlt1 = MFlightLevelCalculator.GetInitialFlightlevel(flightSpec, flightSpec.DestinationAirport, flightSpec.ALT1, true);
                flightSpec.SetFlightLevelAlt1(calculatedFlAlt1, EFlightLevelSource.ByCalculator);
            }

            if (flightSpec.ALT2 != null)
            {
                ASLogManager.Instance.GetLogger(typeof(MFlightScheduleLoader)).Debug("Setting FLAlt2 of flight by invoking MFlightLevelCalculator.GetInitialFlightlevel");

                // The second alternate leg normally starts at the destination, but starts at ALT1
                // when UseNONJARCalculation is set.
                IAirport depAirport = flightSpec.DestinationAirport;
                if (flightSpec.UseNONJARCalculation)
                {
                    depAirport = flightSpec.ALT1;
                }

                int calculatedFlAlt2 = MFlightLevelCalculator.GetInitialFlightlevel(flightSpec, depAirport, flightSpec.ALT2, true);

                flightSpec.SetFlightLevelAlt2(calculatedFlAlt2, EFlightLevelSource.ByCalculator);
            }

            ASLogManager.Instance.GetLogger(typeof(MFlightScheduleLoader)).DebugFormat("All flightlevels set. Flightlevel is {0}. FlightlevelAlt1 is {1}. FlightlevelAlt2 is {2}",
                flightSpec.Flightlevel.ToString(), flightSpec.FlightlevelAlt1.ToString(), flightSpec.FlightlevelAlt2.ToString());

            errorResult.ErrorCode = FlightSpecificationErrorCode.FLTNumber;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingFlightNumberAndATCCallsign;

            // The ATC callsign falls back to the flight number when the schedule gives none.
            flightSpec.FLTNumber = flight.Flt;

            if (!string.IsNullOrEmpty(flight.AtcCallsign))
            {
                flightSpec.ATCCallsign = flight.AtcCallsign;
            }
            else
            {
                flightSpec.ATCCallsign = flight.Flt;
            }

            errorResult.ErrorCode = FlightSpecificationErrorCode.CommercialFlightNumber;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingCommercialFlightNumber;

            flightSpec.CommercialFlightNumber = flight.CommercialFlightNumber;
            
            // Initialize aircraftconfiguration.
            errorResult.ErrorCode = FlightSpecificationErrorCode.AircraftConfiguration;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorInitializingAndSettingAircraftConfiguration;

            // Cached before configuration and pax initialization; InitializeAircraftConfiguration
            // still fetches the default configuration again on its own rather than reading this
            // field.
            m_StandardACConfiguration = GetDefaultAircraftConfiguration(flightSpec);

            InitializeAircraftConfiguration(flight, flightSpec, ref errorResult);

            if (errorResult.ErrorOccurred)
            {
                return null;
            }

            // Initialize fuel and fuelpolicy.
            errorResult.ErrorCode = FlightSpecificationErrorCode.FuelAndFuelPolicy;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorInitializingFuelAndFuelPolicy;

            // Only the next-leg fuel is applied here; the step has no other fuel input.
            initializeFuelAndFuelPolicy(flight, nextLegFuel, flightSpec, ref errorResult);

            if (errorResult.ErrorOccurred)
            {
                return null;
            }

            // Initialize flightrules.
            errorResult.ErrorCode = FlightSpecificationErrorCode.FlightRules;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorInitializingFlightRules;

            // Needs the aircraft's ATC rules and, unless the aircraft is VFR-only, the IFR flags
            // of the departure and destination airports.
            initializeFlightRules(flightSpec, ref errorResult);

            if (errorResult.ErrorOccurred)
            {
                return null;
            }

            // Applied after the initial rule is chosen and before a route is created; a new route
            // changes its rules again below.
            flightSpec.UpdateFlightRules();

            // Initialize route and other stuff related to route.
            errorResult.ErrorCode = FlightSpecificationErrorCode.RouteItem;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingATCRoute;

            // The crew briefing route is used only when present and when initializeAircraft did
            // not set ChangeRouteToDestination because the crew briefing aircraft has a different
            // route type; otherwise FlightRoute is not assigned in this block.
            if (!string.IsNullOrEmpty(flight.CbAtcRoute) && !flight.ChangeRouteToDestination)
            {
                // remove any departure/destination airports from the route - airport and runway is specified separately,
                //  so these may not be there at all for custom route
                string route = flight.CbAtcRoute;
                string depAP = flight.Dep;
                string destAP = flight.Dest;

                // String.Replace removes every occurrence of the airport identifier text anywhere
                // in the route string and leaves the surrounding spaces in place.
                route = route.Replace(depAP, "");
                route = route.Replace(destAP, "");

                EFlightRoute flightRoute;
                // A missing route key is passed on as an empty string.
                string routeKey = String.IsNullOrEmpty(flight.CbRouteKey) ? "" : flight.CbRouteKey;

                // With no route id the route is built as a custom route; with an id it is built as
                // a company route from that id.
                if (string.IsNullOrEmpty(flight.CbRouteId))
                {
                    flightRoute = FlightRouteExtensionMethods.CreateCustomFlightRoute(flightSpec, route, flight.CbSIDId, flight.CbSTARId, flight.CbRouteId,
                                                                     flight.CbRouteName,
                                                                     routeKey, flight.CbRouteRemarks, flight.CbRouteSource);
                }
                else
                {
                    flightRoute = FlightRouteExtensionMethods.CreateCompanyFlightRoute(flightSpec, flight.UseSpecifiedATCRoutingForFiling, route, flight.CbRouteId, flight.CbRouteName,
                                                                      routeKey,
                                                                      flight.CbRouteRemarks, flight.CbSIDId, flight.CbSTARId, false);
                }

                // A null route is still assigned below, leaving the specification with no
                // FlightRoute.
                if (flightRoute != null)
                {
                    // Must be set (again) since creating a FlightRoute (also) changes the FlightRules.
                    flightRoute.FlightRules = EFlightRule.GetFlightRules(SpecificRouteType.Destination, flightSpec);
                }

                flightSpec.FlightRoute = flightRoute;

                if (flight.CbLastOptimizedRouteTime.HasValue) 
                {
                    flightSpec.LastOptimizedRouteTime = flight.CbLastOptimizedRouteTime.Value;
                }

                // Maps the textual route source onto the route just assigned; unknown texts leave
                // its RouteSource unchanged.
                InitializeRouteSource(flight.CbRouteSource, flightSpec.FlightRoute, ref errorResult);
                if (errorResult.ErrorOccurred)
                {
                    return null;
                }
            }

            // SID
            errorResult.ErrorCode = FlightSpecificationErrorCode.SID;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingSID;

            // The departure procedure should be set before the arrival procedure, as the arrival procedure
            // will be used when updating the atc route
            if (!string.IsNullOrEmpty(flight.CbSIDId))
            {
                // Without a departure airport or a route the SID id is ignored.
                if (flightSpec.DepartureAirport != null && flightSpec.FlightRoute != null)
                {
                    var sid = FlightRouteExtensionMethods.GetSID(flightSpec.DepartureAirport, flightSpec.DepartureTime, flightSpec.FlightRoute, flight.CbSIDId, flight.CbDepartureRunway);
                    var sidSource = FlightRouteExtensionMethods.GetSIDSource(sid, flight.CbSIDSource);

                    flightSpec.DestinationFlightRouteController.UpdateATCRouteItemsWithDepartureProcedure(flightSpec.FlightRoute, sid, sidSource);
                }
            }

            // STAR
            errorResult.ErrorCode = FlightSpecificationErrorCode.STAR;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingSTAR;

            if (!string.IsNullOrEmpty(flight.CbSTARId))
            {
                if (flightSpec.DestinationAirport != null && flightSpec.FlightRoute != null)
                {
                    // Procedures are looked up for the estimated arrival time, or for the
                    // departure time while the estimate is still DateTime.MinValue.
                    var at = flightSpec.EstimatedArrivalTime == DateTime.MinValue ? flightSpec.DepartureTime : flightSpec.EstimatedArrivalTime;
                    var star = FlightRouteExtensionMethods.GetSTAR(flightSpec.DestinationAirport, at, flightSpec.FlightRoute, flight.CbSTARId, flight.CbDestinationRunway);
                    var starSource = FlightRouteExtensionMethods.GetSTARSource(star, flight.CbSTARSource);

                    flightSpec.DestinationFlightRouteController.UpdateATCRouteItemsWithArrivalProcedure(flightSpec.FlightRoute, star, starSource);
                }
            }

            // The SID/STAR inclusion flags come from the schedule only when it supplied its own
            // ATC route; otherwise the combined flag takes the user's setting and the separate
            // flags are cleared.
            if (!string.IsNullOrEmpty(flight.CbAtcRoute))
            {
                flightSpec.IncludeSIDSTARInATCRoute = flight.IncludeSIDSTARInATCRoute;
                flightSpec.IncludeSIDInATCRoute = flight.IncludeSIDInATCRoute;
                flightSpec.IncludeSTARInATCRoute = flight.IncludeSTARInATCRoute;
            }
            else
            {
                //Set to default value
                flightSpec.IncludeSIDSTARInATCRoute = EApplication.UserInstance(m_user).UserSettings.IncludeSIDSTARInATC;
                flightSpec.IncludeSIDInATCRoute = false;
                flightSpec.IncludeSTARInATCRoute = false;
            }

            // Approach
            errorResult.ErrorCode = FlightSpecificationErrorCode.Approach;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingApproach;

            if (!string.IsNullOrEmpty(flight.CbApproachId))
            {
                // Only replaces the route's approach when the helper finds none, a different path
                // identifier, or a runway mismatch with the STAR.
                if (this.ShouldApproachBeFoundFromFltApproachId(flightSpec.DestinationAirport, flightSpec.FlightRoute, flight.CbApproachPathIdentifier))
                {
                    var at = flightSpec.EstimatedArrivalTime == DateTime.MinValue ? flightSpec.DepartureTime : flightSpec.EstimatedArrivalTime;
                    // Feature flag from the user's configuration, passed to GetApproach as its
                    // onlyFetchApproaches argument.
                    bool onlyFetchApproaches = ConfigurationHelper.GetConfiguration(flightSpec.User).Features.ShouldAlwaysConnectApproachesToStarsBool;
                    var approach = FlightRouteExtensionMethods.GetApproach(flightSpec.DestinationAirport, at, flightSpec.FlightRoute,
                        flightSpec.FlightRoute.STAR, onlyFetchApproaches, flight.CbApproachId, "",true, flight.CbApproachPathIdentifier);

                    flightSpec.FlightRoute.Approach = approach;
                }
            }

            // Initialize crew and seats.
            errorResult.ErrorCode = FlightSpecificationErrorCode.Crew;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorInitializingCrew;

            // Crew is added to the crew compartments of the aircraft state created in the aircraft
            // step.
            initializeCrew(flight, flightSpec, ref errorResult);

            if (errorResult.ErrorOccurred)
            {
                return null;
            }

            // zero fuel mass and cargo & payload
            errorResult.ErrorCode = FlightSpecificationErrorCode.CargoLuggage;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorInitializingCargoLuggage;

            // Must come before the pax step: it sets SelectedLoadType and PayLoad, which
            // initializeMFCIPax switches on, and it clears existing cargo and luggage.
            initializeAircraftLoad(flight, flightSpec, ref errorResult);

            if (errorResult.ErrorOccurred)
            {
                return null;
            }

            // This method initializes M/F/C/I PAX. 
            errorResult.ErrorCode = FlightSpecificationErrorCode.Pax;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorInitializingPax;

            // Cargo is logged before and after because the pax step may remove all cargo and
            // luggage for payload and ZFM loads.
            ASLogManager.Instance.GetLogger(typeof(MFlightScheduleLoader)).DebugFormat("Before initializing pax, cargo is {0}", flightSpec.AircraftState.Structure.CargoCompartmentList.TotalCargoLuggageWeight());
            initializeMFCIPax(flight.Male, flight.Female, flight.Child, flight.Infant, flight.Adult,
                GetStandardPaxFromStandardAircraftConfiguration(flightSpec), flightSpec, ref errorResult);

            if (errorResult.ErrorOccurred)
            {
                return null;
            }
            ASLogManager.Instance.GetLogger(typeof(MFlightScheduleLoader)).DebugFormat("After initializing pax, cargo is {0}", flightSpec.AircraftState.Structure.CargoCompartmentList.TotalCargoLuggageWeight());

            errorResult.ErrorCode = FlightSpecificationErrorCode.AutoManualStatus;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingAutoManualStatus;

            // Marks the specification as generated automatically.
            flightSpec.AutoManual = "AUTO";

            errorResult.ErrorCode = FlightSpecificationErrorCode.UniqueId;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingUniqueId;

            // UniqueId and SchGuid both take the same guid the specification was constructed with.
            flightSpec.UniqueId = flight.UniqueGuid;

            errorResult.ErrorCode = FlightSpecificationErrorCode.ScheduleGuid;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingScheduleGuid;

            flightSpec.SchGuid = flight.UniqueGuid;

            errorResult.ErrorCode = FlightSpecificationErrorCode.ScheduleInteger;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingScheduleInteger;

            flightSpec.ScheduleFlightId = flight.Id;
            flightSpec.ExternalFlightId = flight.ExternalFlightId;
            flightSpec.URFMilitaryId = flight.URFMilitaryId;
            flightSpec.URFId = flight.URFId;
            
            errorResult.ErrorCode = FlightSpecificationErrorCode.PassThroughDataValues;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingPassthroughValuesFromCustomer;
            
            // A null or empty list leaves the specification's own list untouched.
            if (flight.PassThroughDataList != null && flight.PassThroughDataList.Any())
            {
                flightSpec.PassThroughDataList = flight.PassThroughDataList;
            }
            
            errorResult.ErrorCode = FlightSpecificationErrorCode.FuelParameters;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingFuelParameters;

            return flightSpec;
        }
        #endregion
        
        /// <summary>
        /// True means the route's current approach should be replaced from the schedule's approach
        /// id. Null airport or route gives false; no approach gives true; a given path identifier
        /// that differs gives true; a STAR whose runway differs from the approach's gives true.
        /// Example: approach on 22L and STAR on 04R returns true even when the path identifier
        /// matches.
        /// </summary>
        private bool ShouldApproachBeFoundFromFltApproachId(IAirport destinationAirport, EFlightRoute flightRoute, string approachPathIdentifier = "")
        {
            bool shouldListenForApproachIdentifier = false;

            if(destinationAirport == null || flightRoute == null)
            {
                return shouldListenForApproachIdentifier;
            }

            if (flightRoute.Approach == null)
            {
                shouldListenForApproachIdentifier = true;
            }            
            else
            {
                if(!string.IsNullOrEmpty(approachPathIdentifier))
                {
                    if (flightRoute.Approach.Path.Identifier != approachPathIdentifier)
                    {
                        shouldListenForApproachIdentifier = true;
                    }
                }                

                if(flightRoute.STAR != null)
                {
                    // For this case, we are forcing the Approach away from FlightRoute.Approach if the RunwayIdentifiers do not match.
                    if (flightRoute.Approach.RunwayIdentifier != flightRoute.STAR.RunwayIdentifier)
                    {
                        shouldListenForApproachIdentifier = true;
                    }
                }
            }

            return shouldListenForApproachIdentifier;
        }

        /// <summary>
        /// Case-insensitive match of the text against the short names of the company and custom
        /// sources; any other text keeps the route's existing source. It never writes to
        /// errorResult.
        /// </summary>
        private void InitializeRouteSource(string iRouteSource, EFlightRoute iRoute, ref FlightSpecificationErrorResult errorResult)
        {
            // RouteSource
            if (!string.IsNullOrEmpty(iRouteSource))
            {
                if (iRouteSource.ToLower().Equals(ERouteSource.CompanyRouteSource.ShortName.ToLower()))
                {
                    iRoute.RouteSource = ERouteSource.CompanyRouteSource;
                }
                else if (iRouteSource.ToLower().Equals(ERouteSource.CustomRouteSource.ShortName.ToLower()))
                {
                    iRoute.RouteSource = ERouteSource.CustomRouteSource;
                }
            }
        }

        /// <summary>
        /// Initializes the Aircraft Configuration for the Flight from the default aircraft configuration.
        /// </summary>
        private void InitializeAircraftConfiguration(IEScheduledFlightAuto flight, EFlightSpecification flightSpec, ref FlightSpecificationErrorResult errorResult)
        {
            // Find Standard AircraftConfiguration.

            EAircraftStructureProfile defaultAc = GetAircraftConfigurationFromStandardAircraftConfiguration(flightSpec);
            // Null when there is no default configuration, its id is 0 or the aircraft type has no
            // configuration with that id; the aircraft state then keeps the configuration it was
            // created with.
            if (defaultAc != null)
            {
                // SetAircraftConfiguration.
                (flightSpec.AircraftState as EAircraftState).CurrentConfiguration = defaultAc;
            }
        }

        /// <summary>
        /// Only an EUserAirport whose FIR is null fails, and it fails by throwing with the message
        /// built from m_UserAirportNotValidMessage; null airports and non-user airports pass, so
        /// the method returns true whenever it returns.
        /// </summary>
        private bool IsUserAirportValid(IAirport airport, ref FlightSpecificationErrorResult errorResult)
        {
            bool isValid = true;

            // If its a user airport and FIR is null - Not valid
            if (airport != null && airport is EUserAirport)
            {
                if (airport.FIR == null)
                {
                    isValid = false;
                    throw new Exception(string.Format(m_UserAirportNotValidMessage, airport.Identifier, errorResult.ErrorString));
                }
            }

            return isValid;
        }

        /// <summary>
        /// An aircraft whose ATC rules are "V" in any case gets visual rules and the airport checks
        /// are skipped. Otherwise a non-IFR departure gives VFR then IFR, even if the destination
        /// is also non-IFR; a non-IFR destination gives IFR then VFR; both IFR gives instrument
        /// rules.
        /// </summary>
        private void initializeFlightRules(EFlightSpecification flightSpec, ref FlightSpecificationErrorResult errorResult)
        {
            // Missing aircraft, ATC info or rules all yield an empty string and fall through to
            // the airport checks.
            string aircraftFlightRules = flightSpec?.Aircraft?.ATCInfo?.Rules?.ToUpper() ?? "";
            if (aircraftFlightRules == "V")
            {
                flightSpec.FlightRules = new EVisualFlightRules();
                return;
            }

            // Try to find correct FlightRule - Initialvalue.
            if (!(flightSpec.DepartureAirport.IFR))
            {
                flightSpec.FlightRules = new VFRThenIFRFlightRule();
            }
            else if (!(flightSpec.DestinationAirport.IFR))
            {
                flightSpec.FlightRules = new IFRThenVFRFlightRule();
            }
            else
            {
                flightSpec.FlightRules = new EInstrumentalFlightRules();
            }
        }

        /// <summary>
        /// Initialized the "takeOff/landing/alternative runway".
        /// </summary>
        private void initializeRunways(IEScheduledFlightAuto flight, EFlightSpecification flightSpec, ref FlightSpecificationErrorResult errorResult)
        {
            // Navigation data is fetched for the departure time, or for the current UTC time when
            // departure is unset, so runways come from the data valid for that moment.
            DateTime dateTime = flightSpec.DepartureTime == DateTime.MinValue ? DateTime.UtcNow : flightSpec.DepartureTime;
            var navigationDataManager = NavigationDataManagerAccessor.Instance(dateTime, true);

            SelnoTix.NavigationDatabase.Route.NavigationRepository repository = navigationDataManager.Repository;

            // First initialize departure RW
            if (flightSpec.DepartureAirport != null && !string.IsNullOrEmpty(flight.CbDepartureRunway))
            {
                // Exact match on airport identifier and runway identifier; an unmatched identifier
                // sets the runway to null, while an empty identifier leaves the property
                // untouched.
                flightSpec.DepartureRunway = repository.Runways.FirstOrDefault(r => r.Airport.Identifier == flightSpec.DepartureAirport.Identifier && r.Identifier == flight.CbDepartureRunway);
            }

            // Then initialize destiantion RW
            if (flightSpec.DestinationAirport != null && !string.IsNullOrEmpty(flight.CbDestinationRunway))
            {
                flightSpec.DestinationRunway = repository.Runways.FirstOrDefault(r => r.Airport.Identifier == flightSpec.DestinationAirport.Identifier && r.Identifier == flight.CbDestinationRunway);
            }

            if (flightSpec.ALT1 != null && !string.IsNullOrEmpty(flight.CbALT1Runway))
            {
                flightSpec.ALT1Runway = repository.Runways.FirstOrDefault(r => r.Airport.Identifier == flightSpec.ALT1.Identifier && r.Identifier == flight.CbALT1Runway);
            }

            if (flightSpec.ALT2 != null && !string.IsNullOrEmpty(flight.CbALT2Runway))
            {
                flightSpec.ALT2Runway = repository.Runways.FirstOrDefault(r => r.Airport.Identifier == flightSpec.ALT2.Identifier && r.Identifier == flight.CbALT2Runway);
            }

            // The departure alternate's runway is read from the CbTOALTRunway field.
            if (flightSpec.DALT != null && !string.IsNullOrEmpty(flight.CbTOALTRunway))
            {
                flightSpec.DALTRunway = repository.Runways.FirstOrDefault(r => r.Airport.Identifier == flightSpec.DALT.Identifier && r.Identifier == flight.CbTOALTRunway);
            }
        }

        public enum FlightListSource
        {
            CrewBriefing = 0,
            Scheduled_Flights = 1
        }

        /// <summary>
        /// Looks up flight.Acft, sets the aircraft's empty ATC ident to the flight number, and
        /// builds the aircraft state the later steps read. Cargo offload is allowed only when both
        /// the aircraft and the application setting permit it. A missing aircraft sets
        /// ErrorOccurred and throws with the current error text.
        /// </summary>
        private void initializeAircraft(IEScheduledFlightAuto flight, EFlightSpecification flightSpec, ref FlightSpecificationErrorResult errorResult)
        {
            // Get a copy of the aircraft from the repository.
            IEAircraft aircraft = m_aircraftRepository.GetAircraft(flight.Acft);

            if (aircraft != null)
            {
                if (aircraft.ATCInfo != null && string.IsNullOrEmpty(aircraft.ATCInfo.Ident))
                {
                    aircraft.ATCInfo.Ident = flight.Flt;
                }

                flightSpec.AircraftState = aircraft.CreateStateObject() as EAircraftState;

                if (aircraft.AllowCargoOffload && EApplication.GenericInstance.ApplicationSettings.AutoUploadAllowCargoOffload)
                {
                    flightSpec.AllowCargoOffLoad = true;
                }

                if (!string.IsNullOrEmpty(flight.CbAcft) && flight.HasAircraftChanged())
                {
                    IEAircraft cbAircraft = m_aircraftRepository.GetAircraft(flight.CbAcft);
                    // An unknown crew briefing aircraft gives a null route type, which differs
                    // from the scheduled aircraft's, so the route is also switched to the
                    // destination in that case.
                    if (cbAircraft?.RouteType != aircraft.RouteType)
                    {
                        flight.ChangeRouteToDestination = true;
                    }
                }
            }
            else
            {
                errorResult.ErrorOccurred = true;
                throw new Exception(errorResult.ErrorString + " - Unable to find aircraft: " + flight.Acft);
            }

            // An FMS flagged for default upload turns uploading on. If uploading is on but the
            // aircraft has no FMS definition, only a warning is logged; when uploading is off it
            // is written back as false.
            if (flightSpec.Aircraft.FMS != null && flightSpec.Aircraft.FMS.UploadFlightsToFMSAsDefault)
            {
                // Set as default.
                flightSpec.ShouldUploadFMS = true;
            }

            if (flightSpec.ShouldUploadFMS)
            {
                if (flightSpec.Aircraft.FMS == null)
                {
                    ASLogManager.Instance.GetLogger(typeof (MFlightFLTLoader)).Warning("Upload to FMS is true, but selected aircraft has no FMS definition");
                }
                else
                {
                    flightSpec.ShouldUploadFMS = true;
                }
            }
            else
            {
                flightSpec.ShouldUploadFMS = false;
            }
        }

        private void initializeFuelAndFuelPolicy(IEScheduledFlightAuto flight, ASMass nextLegFuel, EFlightSpecification flightSpec, ref FlightSpecificationErrorResult errorResult)
        {
            // Will only be set for flights 'in the middle of route'.
            if (nextLegFuel != null)
            {
                // A null nextLegFuel keeps the specification's existing NextLegFuel.
                flightSpec.NextLegFuel = nextLegFuel;
            }
        }
        #region LoadSheetUpload

        /// <summary>
        /// Initializes the aircraft load (ZFM (ZFWeight), Payload or Standardload)
        /// </summary>
        private void initializeAircraftLoad(IEScheduledFlightAuto flight, EFlightSpecification flightSpec, ref FlightSpecificationErrorResult errorResult)
        {
            // Remove all Cargo and Luggage already present and start fresh.
            flightSpec.AircraftState.Structure.CargoCompartmentList.RemoveAllCargo();
            flightSpec.AircraftState.Structure.CargoCompartmentList.RemoveAllLuggage();

            // ECargoType is the default and stays selected for cargo loads and when the schedule
            // has no load section at all.
            IELoadType loadType = new ECargoType(); // ZFW - Default value

            // First, check if the ZFW section was present - try to initialize (ZFW, Payload and TotalPAX)
            if (flight.AircraftLoad != null)
            {
                // Cargo: the value becomes cargo weight and payload. Payload: only PayLoad is set.
                // ZFM: the value is capped at the type's maximum, and payload is ZFM minus the dry
                // operating mass, or 0 when that mass exceeds it. Example: max 60000 lb, input
                // 62000, dry mass 40000 gives ZFM 60000 and payload 20000.
                switch (flight.AircraftLoad.Type)
                {
                    case ELoadTypes.Cargo:
                        flightSpec.AircraftState.Structure.CargoCompartmentList.SetWeight(flight.AircraftLoad.Value, CargoType.Cargo);
                        flightSpec.PayLoad = flight.AircraftLoad.Value;
                        break;
                    case ELoadTypes.Payload:
                        loadType = new EPayloadType();
                        flightSpec.PayLoad = flight.AircraftLoad.Value;
                        break;
                    case ELoadTypes.ZeroFuelMass:

                        loadType = new EZeroFuelMassType();

                        flightSpec.PayLoad = ASMass.Create<Pound>(0);

                        // Find max ZFWmass
                        ASMass maxZfw = flightSpec.AircraftState.Aircraft.Type.MaxZeroFuelMass;
                        ASMass value = flight.AircraftLoad.Value;

                        ASMass dryOperationMass = ASMass.Create<Pound>(0);
                        if (flightSpec.AircraftState != null)
                        {
                            // Uses the load type the specification holds before this method
                            // assigns the new one at its end.
                            dryOperationMass = flightSpec.AircraftState.GetDryOperationMass(flightSpec.SelectedLoadType);
                        }

                        if (value > maxZfw)
                        {
                            value = maxZfw;
                        }

                        if (dryOperationMass <= value)
                        {
                            flightSpec.PayLoad = value - dryOperationMass;
                        }

                        //Must set it after Payload
                        flightSpec.SelectedZeroFuelMass = value;
                        flightSpec.TotalPax = flight.TotalPax;
                        break;
                }
            }

            // Fallback - Just create the default load type
            flightSpec.SelectedLoadType = loadType;
        }

        /// <summary>
        /// A configuration id of 0 counts as none; otherwise the id is looked up in the aircraft
        /// type's ConfigurationList, giving null when no entry matches.
        /// </summary>
        private EAircraftStructureProfile GetAircraftConfigurationFromStandardAircraftConfiguration(EFlightSpecification flightSpec)
        {
            EAircraftStructureProfile aircraftConfig = null;
            IEDefaultAircraftConfiguration standardAcConfig = GetDefaultAircraftConfiguration(flightSpec);
            if (standardAcConfig != null)
            {
                if (standardAcConfig.AircraftConfigurationId != 0)
                {
                    aircraftConfig = (flightSpec.Aircraft.Type as EAircraftType).ConfigurationList.FirstOrDefault(a => a.Id == standardAcConfig.AircraftConfigurationId);
                }
            }
            return aircraftConfig;
        }

        /// <summary>
        /// Depends on m_StandardACConfiguration, so it reflects the current flight only once
        /// ToFlightSpec has cached that configuration.
        /// </summary>
        private ASMass GetStandardCargoFromStandardAircraftConfiguration(EFlightSpecification flightSpec)
        {
            return EApplication.UserInstance(m_user).FlightDefaultAircraftConfigurationManager.GetStandardCargo(flightSpec, m_StandardACConfiguration);
        }

        /// <summary>
        /// Same dependency on the cached configuration as the cargo helper.
        /// </summary>
        private ASMass GetStandardPayloadFromStandardAircraftConfiguration(EFlightSpecification flightSpec)
        {
            return EApplication.UserInstance(m_user).FlightDefaultAircraftConfigurationManager.GetStandardPayload(flightSpec, m_StandardACConfiguration);
        }

        /// <summary>
        /// ToFlightSpec calls this after caching the configuration; the result is the
        /// standardTotalPax floor used by initializeMFCIPax.
        /// </summary>
        private int GetStandardPaxFromStandardAircraftConfiguration(EFlightSpecification flightSpec)
        {
            return EApplication.UserInstance(m_user).FlightDefaultAircraftConfigurationManager.GetStandardPax(m_StandardACConfiguration);
        }

        /// <summary>
        /// Asks the manager afresh on every call; only ToFlightSpec stores the result.
        /// </summary>
        public IEDefaultAircraftConfiguration GetDefaultAircraftConfiguration(EFlightSpecification flightSpec)
        {
            return EApplication.UserInstance(m_user).FlightDefaultAircraftConfigurationManager.GetDefaultAircraftConfiguration(flightSpec);
        }

        /// <summary>
        /// Both comma and period are replaced with the current culture's decimal separator before
        /// TryParse. Example: with "." as separator, "12,5" becomes "12.5" and parses as 12.5,
        /// while "1,234.5" becomes "1.234.5" and fails.
        /// </summary>
        private bool parsePPSDouble(string str, out double result)
        {
            // Convert appropriate to configured decimal seperator.
            str = str.Replace(",", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator);
            str = str.Replace(".", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator);

            if (double.TryParse(str, out result))
            {
                return true;
            }
            return false;
        }
        #endregion

        #region Pax Initialization
        /// <summary>
        /// Sets the correct amount of M/F/C/I PAX based on input from the CrewBriefing admin
        /// </summary>
        private void initializeMFCIPax(int numberOfMales, int numberOfFemales, int numberOfChildren, int numberOfInfants, int numberOfAdults, int standardTotalPax, EFlightSpecification flightSpec, ref FlightSpecificationErrorResult errorResult)
        {
            // Compartments are emptied first so the counts below replace, rather than add to, any
            // passengers already loaded.
            flightSpec.AircraftState.Structure.PaxCompartmentList.EmptyPaxCompartments();

            ASLog logger = ASLogManager.Instance.GetLogger(typeof (MFlightFLTLoader));
            logger.DebugFormat("Male pax: {0}", numberOfMales);
            logger.DebugFormat("Female pax: {0}", numberOfFemales);
            logger.DebugFormat("Infants pax: {0}", numberOfInfants);
            logger.DebugFormat("Children pax: {0}", numberOfChildren);
            logger.DebugFormat("Adult pax: {0}", numberOfAdults);
            logger.DebugFormat("StandardTotal pax: {0}", standardTotalPax);

            if (flightSpec.AircraftState != null)
            {
                // Example: 2 males, 3 females, 1 child, 1 infant, no adults and standard 0 gives 7
                // and specific pax. With 10 adults the total is 12, loaded as adults. With
                // standard 150 the total is 150, all adults.
                int totalPax = numberOfMales + numberOfFemales + numberOfChildren + numberOfInfants;

                bool setAdult = false;
                // Once adults are given, the male and female counts are left out, and children and
                // infants are included in the adult total.
                if(numberOfAdults > 0)
                {
                    totalPax = numberOfAdults + numberOfChildren + numberOfInfants;
                    setAdult = true;
                }

                // Here we set the max pax count 
                if (standardTotalPax > totalPax)
                {
                    totalPax = standardTotalPax;
                    setAdult = true;
                }

                if(setAdult)
                {
                    logger = ASLogManager.Instance.GetLogger(typeof (MFlightFLTLoader));
                    logger.Debug("Setting adult pax");
                    // Every passenger, children and infants included, is loaded as Adult when an
                    // adult count or a larger standard total applies.
                    flightSpec.AircraftState.Structure.PaxCompartmentList.SetPax(totalPax, PaxTypes.Adult, true);
                }
                else
                {
                    logger = ASLogManager.Instance.GetLogger(typeof (MFlightFLTLoader));
                    logger.Debug("Setting specific pax");
                    // Compartments are switched to standard load before the per-category counts
                    // are added.
                    flightSpec.AircraftState.Structure.PaxCompartmentList.ChangePaxCompartmentsToStandardLoad(true);
                    
                    flightSpec.AircraftState.Structure.PaxCompartmentList.AddPax(numberOfMales, PaxTypes.Male);
                    flightSpec.AircraftState.Structure.PaxCompartmentList.AddPax(numberOfFemales, PaxTypes.Female);
                    flightSpec.AircraftState.Structure.PaxCompartmentList.AddPax(numberOfChildren, PaxTypes.Child);
                    flightSpec.AircraftState.Structure.PaxCompartmentList.AddPax(numberOfInfants, PaxTypes.Infant);
                }

                flightSpec.TotalPax = totalPax;

                // For a cargo load with a payload above zero (compared with precision 1), standard
                // luggage is disabled; for payload and ZFM loads, the cargo and luggage added with
                // the passengers are removed so the given payload or ZFM alone sets the mass.
                switch (flightSpec.SelectedLoadType.TypeId)
                {
                    case ((int)(ELoadTypes.Cargo)):
                        if(flightSpec.PayLoad.BiggerThan(ASMass.Create(0, flightSpec.Aircraft.Type.WeightUnit), 1))
                        {
                            flightSpec.AircraftState.Structure.PaxCompartmentList.StandardLuggageEnabled = false;
                        }
                        break;
                    case ((int)(ELoadTypes.Payload)):
                    case ((int)(ELoadTypes.ZeroFuelMass)):
                        // Here we have to empty the paxcompartments of pax and luggage for figuring out
                        // the ZFW (payload/cargo)
                        // Therefore we have to empty the Mass of MFCI:
                        flightSpec.AircraftState.Structure.CargoCompartmentList.RemoveAllCargo();
                        flightSpec.AircraftState.Structure.CargoCompartmentList.RemoveAllLuggage();
                        break;
                }
            }
        }
        #endregion

        #region CrewInitialization
        /// <summary>
        /// Maps the schedule's crew fields to crew types: commander, first officer, five trainees
        /// and two ACMs. The dispatcher is set from Ca6 even when it is empty and even without an
        /// aircraft state.
        /// </summary>
        private void initializeCrew(IEScheduledFlightAuto flight, EFlightSpecification flightSpec, ref FlightSpecificationErrorResult errorResult)
        {
            if (flightSpec.AircraftState != null)
            {
                // Crew compartments are reached through the concrete EStructure type.
                var structure = flightSpec.AircraftState.Structure as EStructure;

                SetCrewMember(flight.Cmd, CrewType.Pilot, structure.CrewCompartmentList);
                SetCrewMember(flight.Cop, CrewType.FirstOfficer, structure.CrewCompartmentList);
                SetCrewMember(flight.Ca1, CrewType.Trainee, structure.CrewCompartmentList);
                SetCrewMember(flight.Ca2, CrewType.Trainee, structure.CrewCompartmentList);
                SetCrewMember(flight.Ca3, CrewType.Trainee, structure.CrewCompartmentList);
                SetCrewMember(flight.Ca4, CrewType.Trainee, structure.CrewCompartmentList);
                SetCrewMember(flight.Ca5, CrewType.Trainee, structure.CrewCompartmentList);
                SetCrewMember(flight.Acm, CrewType.ACM, structure.CrewCompartmentList);
                SetCrewMember(flight.Acm2, CrewType.ACM, structure.CrewCompartmentList);
            }

            flightSpec.Dispatcher = new ECrewMember() {CrewMemberID = flight.Ca6};
        }

        /// <summary>
        /// Sets a crewmemeber
        /// </summary>
        private void SetCrewMember(string initials, CrewType type, IECrewCompartmentList crew)
        {
            // Empty initials and the placeholder "0" add no crew member.
            if (!string.IsNullOrEmpty(initials) && !(initials == "0"))
            {
                ECustomCrewMember crewMember = new ECustomCrewMember() {CrewMemberID = initials};

                crew.AddCrewByType(crewMember, type);
            }
        }
        #endregion
    }
}
