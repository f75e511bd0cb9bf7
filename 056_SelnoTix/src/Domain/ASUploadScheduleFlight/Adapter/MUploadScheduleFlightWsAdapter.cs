/*
 * Builds EScheduledFlightAuto entities for automatic upload by combining scheduled flights with
 * registered crew flight plans fetched from web services. GetFlightsForAutoUploadNew loads both
 * sources for a 36-hour window, keys the registered flights by scheduled flight id, and passes
 * each scheduled flight to GetFlight with its match or with null. GetFlight fills the scheduled
 * fields through the Load helpers and stores a semicolon-separated next-leg line built by
 * GetFLTNextLegData. It then overlays Cb, route and filing fields from the crew plan. The legacy
 * region repeats this flow for records from the legacy service. All members are static and share
 * no state.
 */
namespace SelnoTix.Domain.ASUploadScheduleFlight.Adapter
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Globalization;
    using System.Text;
    using System.Text.RegularExpressions;
    using SelnoTix.Domain.ASFlight.Entity;
    using SelnoTix.Domain.ASFlight.Entity.FlightLoad;
    using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
    using SelnoTix.Domain.ASUploadScheduleFlight.Entity;
    using global::ASInterfaces.UserInterfaces;
    using SelnoTix.Foundation.ASWebServices;
    using SelnoTix.Utility.ASUnits.ASMass;
    using SelnoTix.Foundation.ASWebServices.RetrieveScheduledFlightServiceReference;
    using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;
    using FlightRegistrationServiceReference = SelnoTix.Foundation.ASWebServices.FlightRegistrationServiceReference;
    using RetrieveScheduledFlightServiceReference = SelnoTix.Foundation.ASWebServices.RetrieveScheduledFlightServiceReference;
    using LegacyScheduledFlightServiceReference = SelnoTix.Foundation.ASWebServices.LegacyScheduledFlightServiceReference;
    using RegisteredFlight = SelnoTix.Foundation.ASWebServices.FlightRegistrationServiceReference.RegisteredFlight;

    /// <summary>
    /// Handles the mapping and converting of entities from the PPS WebService
    /// </summary>
    public class MUploadScheduleFlightWsAdapter
    {
        private const string Password = "<password>";

        /// <summary>
        /// Service request to Get a "clean" flight, clean in the sense of not having
        /// any data already related to it. 
        /// Retrieves flight base on SelnoTix Id
        /// </summary>
        /// <param name="user">IUser</param>
        /// <param name="nextLegDataFormat"></param>
        /// <returns>FlighInfo type EScheduledFlightAuto</returns>
        public static IEnumerable<IEScheduledFlightAuto> GetFlightsForAutoUploadNew(IUser user,
            NextLegDataFormat nextLegDataFormat = NextLegDataFormat.Persistent)
        {
            // One entity is added for each scheduled flight the service returns, whether or not a
            // matching registered flight exists, so the result has as many items as that
            // collection.
            List<EScheduledFlightAuto> filteredflights = new List<EScheduledFlightAuto>();
            // The window runs from the current UTC time to 36 hours later; a call at 10:00 UTC
            // covers 10:00 until 22:00 UTC the next day. The same two bounds go to both services,
            // so the two lists cover the same period.
            DateTime fromDate = DateTime.UtcNow.AddHours(0);
            DateTime toDate = DateTime.UtcNow.AddHours(36);

            // Stays null if the service hands back null. In that case the mapping loop below is
            // skipped and an empty array is returned.
            ScheduledFlightCollection flights = null;

            // The using block disposes the client as soon as the call returns, before any mapping
            // starts.
            using (var client = WebServiceFactoryFacade.GetRetrieveScheduledFlightService())
            {
                // The returned collection is kept and read only after the client has been
                // disposed.
                flights = client.GetScheduledFlights(user, fromDate, toDate);
            }            

            List<RegisteredFlight> crewFlights;
            Dictionary<int, RegisteredFlight> crewFlightDictionary;

            // Unlike the scheduled-flight client, this one is created for a given user, and the
            // user is not passed to the call itself.
            using (var client = WebServiceFactoryFacade.GetFlightRegistrationService(user))
            {
                crewFlights = client.GetRegisteredFlights(fromDate, toDate).ToList();
            }

            // Registered flights are indexed by scheduled flight id, so each scheduled flight is
            // paired with at most one crew plan.
            crewFlightDictionary = new Dictionary<int, RegisteredFlight>();
            foreach (RegisteredFlight item in crewFlights)
            {
                // A plan counts as recalculated only when recalculation information exists and
                // flags it; absent information means not recalculated.
                bool recalculated = item.FlightPlan.RecalculationInformation != null &&
                    item.FlightPlan.RecalculationInformation.IsRecalculated;
                int scheduledFlightId = item.FlightPlan.ScheduleFlightInformation.ScheduledFlightId;

                // Plans without a positive scheduled flight id, and recalculated plans, are left
                // out of the index. A scheduled flight whose only plans were left out is mapped as
                // if no crew plan existed.
                if (scheduledFlightId > 0 && !recalculated)
                {
                    // When several plans share an id, the first in service order is kept and later
                    // ones are dropped. For example, plans A then B both with id 7 leave A under
                    // key 7. Add throws on a duplicate key, so the check is required.
                    if (!crewFlightDictionary.ContainsKey(scheduledFlightId))
                    {
                        crewFlightDictionary.Add(scheduledFlightId, item);
                    }
                }
            }

            if (flights != null)
            {
                foreach (ScheduledFlight item in flights)
                {
                    RegisteredFlight crewFlight = null;

                    // Ids of zero or below are not looked up, so those flights go to GetFlight
                    // with a null crew flight.
                    if (item.ScheduledFlightId > 0 && crewFlightDictionary.ContainsKey(item.ScheduledFlightId))
                    {
                        crewFlight = crewFlightDictionary[item.ScheduledFlightId];
                    }

                    // The output keeps the order in which the service returned the scheduled
                    // flights.
                    filteredflights.Add(GetFlight(item, crewFlight, nextLegDataFormat));
                }
            }

            // The list is copied into an array and returned through the interface type.
            return filteredflights.ToArray();
        }

        /// <summary>
        /// Maps one scheduled flight and, when a crew plan is given, also fills the Cb, route,
        /// filing, crew, load and upload-time fields from it. The steps run in a fixed order on a
        /// single entity. Each Load helper writes into the instance it receives and returns that
        /// same instance, so later steps can overwrite values set by earlier ones.
        /// </summary>
        public static EScheduledFlightAuto GetFlight(ScheduledFlight schFlight, RegisteredFlight crewFlight,
            NextLegDataFormat nextLegDataFormat = NextLegDataFormat.Persistent)
        {
            EScheduledFlightAuto flight = null;

            // Only NoData is checked. It stores an empty next-leg string, and every other format
            // value builds the full line through GetFLTNextLegData.
            if (nextLegDataFormat == NextLegDataFormat.NoData)
            {
                flight = new EScheduledFlightAuto("", schFlight.Gufi);
            }
            else
            {
                flight = new EScheduledFlightAuto(GetFLTNextLegData(schFlight, crewFlight), schFlight.Gufi);
            }
            // Id holds the scheduled flight id, the same key that was used to pair the crew plan.
            flight.Id = schFlight.ScheduledFlightId;
            flight.ExternalFlightId = schFlight.ExternalFlightId;
            // The null-conditional reads turn an absent CustomReferences block, or a null or empty
            // id, into an empty string rather than null.
            flight.URFMilitaryId = string.IsNullOrEmpty(schFlight.CustomReferences?.MilID) ? string.Empty : schFlight.CustomReferences?.MilID;
            flight.URFId = string.IsNullOrEmpty(schFlight.CustomReferences?.RefID) ? string.Empty : schFlight.CustomReferences?.RefID;
            // Yields a one-letter code, or an empty string when the flight type is absent or
            // NotSet.
            flight.TypeOfFlight = LoadTypeOfFlight(schFlight);
            // The boolean becomes the literal text AUTO or MAN. The crew-plan block writes the
            // same pair into CbAutoMan from its own flag.
            flight.Automan = schFlight.AutomaticProcessing ? "AUTO" : "MAN";
            flight.Acft = schFlight.AircraftRegistration;
            flight.AtcCallsign = schFlight.IcaoFlightNumber;
            // The commercial flight number is stored twice, as Flt and as CommercialFlightNumber.
            flight.Flt = schFlight.CommercialFlightNumber;
            flight.CommercialFlightNumber = schFlight.CommercialFlightNumber;
            // LoadAirports writes into this same entity. Airport roles absent from the list leave
            // their properties untouched.
            flight = LoadAirports(schFlight, flight);
            // STD is cut to whole minutes, so 08:45:37 becomes 08:45:00. STA on the next line
            // keeps its seconds.
            flight.Std = ParseDateTimeWithoutSecoonds(schFlight.ScheduledTimeOfDeparture);
            flight.Sta = schFlight.ScheduledTimeOfArrival;

            // A pass-through list is created only when the source has entries. Otherwise the
            // property keeps whatever value the entity already had.
            if (schFlight.PassThrough != null && schFlight.PassThrough.Any())
            {
                flight.PassThroughDataList = new List<IEPassThroughData>();

                foreach (var item in schFlight.PassThrough)
                {
                    // Entries with an empty name or a null value are dropped, so the created list
                    // can still end up empty.
                    if (!string.IsNullOrEmpty(item.Name) && item.Value != null)
                    {
                        flight.PassThroughDataList.Add(new EPassThroughData(item.Name, item.Value));
                    }
                }
            }

            // The load, passenger and crew helpers each write only their own properties, so their
            // relative order does not change the result.
            flight = LoadAircraftLoad(schFlight, flight);
            flight = LoadPax(schFlight, flight);
            flight = LoadCrew(schFlight, flight);

            // Everything below needs a registered plan. With none, the Cb, filing and route fields
            // keep whatever values the entity already had.
            if (crewFlight != null && crewFlight.FlightPlan != null)
            {
                FlightRegistrationServiceReference.FlightPlan crewFlightPlan = crewFlight.FlightPlan;

                flight.CbTypeOfFlight = LoadTypeOfFlight(crewFlightPlan);
                // This is read from the crew plan's schedule information and can differ from
                // Automan, which came from the scheduled flight.
                flight.CbAutoMan = crewFlightPlan.ScheduleFlightInformation.AutomaticProcessing ? "AUTO" : "MAN";
                flight.CbAcft = crewFlightPlan.AircraftInformation.AircraftRegistration;
                // Each airport role is looked up separately. A role absent from the plan gives an
                // empty string, which still replaces the earlier value.
                flight.CbDep = LoadAirportIdentifier(crewFlightPlan.Airports, FlightRegistrationServiceReference.AirportType.Origin);
                flight.CbDest = LoadAirportIdentifier(crewFlightPlan.Airports, FlightRegistrationServiceReference.AirportType.Destination);
                flight.CbAlt1 = LoadAirportIdentifier(crewFlightPlan.Airports, FlightRegistrationServiceReference.AirportType.Alternate1);
                flight.CbAlt2 = LoadAirportIdentifier(crewFlightPlan.Airports, FlightRegistrationServiceReference.AirportType.Alternate2);
                flight.CbDalt = LoadAirportIdentifier(crewFlightPlan.Airports, FlightRegistrationServiceReference.AirportType.Enroute);
                // CbStd comes from the flight identification. CbEtd, CbSta and CbEta come from the
                // summary and are left as they were when it is absent.
                flight.CbStd = crewFlightPlan.FlightIdentification.ScheduledTimeOfDeparture;

                FlightRegistrationServiceReference.FlightPlanSummary crewFlightPlanSummary = crewFlightPlan.FlightPlanSummary;
                if (crewFlightPlanSummary != null)
                {
                    flight.CbEtd = crewFlightPlanSummary.EstimatedOffBlockTime;
                    flight.CbSta = crewFlightPlanSummary.ScheduledTimeOfArrival;
                    flight.CbEta = crewFlightPlanSummary.EstimatedTimeOfArrival;
                }

                // Minutes from the Total fuel entry, or 0 when there is no fuel information or no
                // Total entry.
                flight.CbDestMin = GetDurationInMinutes(crewFlightPlan);

                // This block must come before the route block. GetAndInsertDataFromFLTString may
                // set CbSpecifiedATCRouteForFiling, which the CbAtcRoute choice below reads.
                // Moving it after the route block would make CbAtcRoute ignore a route taken from
                // the FLT text.
                if (crewFlightPlan.AdditionalFlightPlanInformation != null)
                {
                    flight = LoadPax(crewFlightPlan.AdditionalFlightPlanInformation.PassengerInformation, flight);
                    flight = GetAndInsertDataFromFLTString(crewFlightPlan.AdditionalFlightPlanInformation.FLTAsString, flight);
                }

                if (crewFlightPlan.RouteInformation != null)
                {
                    // The initial flight level is stored as text, in whatever form its ToString
                    // produces.
                    flight.CbFl = crewFlightPlan.RouteInformation.InitialFlightLevel.ToString();
                    flight.CbRouteKey = crewFlightPlan.RouteInformation.ASRouteKey;
                    flight.OptimizedATCRoute = crewFlightPlan.RouteInformation.RouteOptimization.OptimizedRoute; 
                    flight.CbLastOptimizedRouteTime = crewFlightPlan.RouteInformation.LatestRouteCalculationTime;
                    // A specified filing route from the FLT text wins; otherwise the plan's route
                    // description is used. For example, with an empty specified route and a
                    // description D, CbAtcRoute becomes D.
                    flight.CbAtcRoute = string.IsNullOrEmpty(flight.CbSpecifiedATCRouteForFiling)
                        ? crewFlightPlan.RouteInformation.RouteDescription
                        : flight.CbSpecifiedATCRouteForFiling;
                    flight.CbRouteId = crewFlightPlan.RouteInformation.RouteId;
                    flight.CbRouteName = crewFlightPlan.RouteInformation.RouteName;
                    flight.CbRouteRemarks = crewFlightPlan.RouteInformation.RouteRemarks;
                    flight.CbRouteSource = crewFlightPlan.RouteInformation.RouteSource;
                }

                if (crewFlightPlan.FilingInformation != null)
                {
                    // This is derived from the filing route key by keeping only its digits, as
                    // GetFilingFlightLevel shows.
                    flight.FilingFlightLevel = GetFilingFlightLevel(crewFlightPlan.FilingInformation);
                    flight.FilingRouteKey = crewFlightPlan.FilingInformation.ASFilingRouteKey;
                    // The enum member's name is upper-cased, so the stored text follows those
                    // member names.
                    flight.FilingStatus = crewFlightPlan.FilingInformation.FilingStatus.ToString().ToUpper();
                    flight.FilingTime = crewFlightPlan.FilingInformation.FilingTime;
                    flight.FilingDep = LoadAirportIdentifier(crewFlightPlan.FilingInformation.FilingAirports, FlightRegistrationServiceReference.AirportType.Origin);
                    flight.FilingDest = LoadAirportIdentifier(crewFlightPlan.FilingInformation.FilingAirports, FlightRegistrationServiceReference.AirportType.Destination);
                    flight.FilingAlt1 = LoadAirportIdentifier(crewFlightPlan.FilingInformation.FilingAirports, FlightRegistrationServiceReference.AirportType.Alternate1);
                    flight.FilingAlt2 = LoadAirportIdentifier(crewFlightPlan.FilingInformation.FilingAirports, FlightRegistrationServiceReference.AirportType.Alternate2);
                }

                // Cb crew codes and loads come from the crew plan. A null crew information block
                // leaves the Cb crew fields as they were.
                flight = LoadCrew(crewFlightPlan.CrewInformation, flight);
                flight = LoadLoadAndMass(crewFlightPlan.LoadList, crewFlightPlan.MassList, flight);

                // CbUploadTime is assigned even when there is no briefing information, so in that
                // case it ends up null and clears any earlier value.
                DateTime? uploadTimeFromBriefing = null;
                if (crewFlightPlan.CrewBriefingInformation != null)
                {
                    uploadTimeFromBriefing = crewFlightPlan.CrewBriefingInformation.UploadTime;
                }

                flight.CbUploadTime = uploadTimeFromBriefing;
            }
            return flight;
        }

        /// <summary>
        /// Keeps only the digit characters of the filing route key, in their order, and returns an
        /// empty string for a null or empty key. For example, a key of ABC350XY gives 350. A1B350
        /// gives 1350, because digits from separate places are joined together.
        /// </summary>
        private static string GetFilingFlightLevel(FlightRegistrationServiceReference.FilingInformation filingInformation)
        {
            string filingFlightLevel = "";
            string filingRouteKey = filingInformation.ASFilingRouteKey;

            if (!string.IsNullOrEmpty(filingRouteKey))
            {
                filingFlightLevel = Regex.Replace(filingRouteKey, "[^0-9]", "");
            }
            return filingFlightLevel;
        }

        /// <summary>
        /// Returns the duration of the fuel entry typed Total, in whole minutes; when several Total
        /// entries exist, the last one wins. The value passes through a string and Int32.TryParse,
        /// so an exception inside the try, or text that does not parse, yields 0.
        /// </summary>
        private static int GetDurationInMinutes(FlightRegistrationServiceReference.FlightPlan flightPlan)
        {
            int durationInMinutes = 0;

            if (flightPlan.FuelInformation != null && flightPlan.FuelInformation.FuelList.Any())
            {
                try
                {
                    // Holds the Total duration as text. It stays empty when no Total entry exists,
                    // which leaves the result at 0.
                    String totalDurationInMinutes = "";
                    foreach (FlightRegistrationServiceReference.Fuel fuel in flightPlan.FuelInformation.FuelList)
                    {
                        switch (fuel.Type)
                        {
                            case FlightRegistrationServiceReference.FuelType.Total:
                                totalDurationInMinutes = fuel.DurationInMinutes.ToString();
                                break;
                        }
                    }

                    if (!string.IsNullOrEmpty(totalDurationInMinutes))
                    {
                        // On a failed parse TryParse writes 0 to the out value, so the method
                        // returns 0 in that case too.
                        if (Int32.TryParse(totalDurationInMinutes, out durationInMinutes))
                        {
                            // found a valid integer, store as int			
                        }
                    }
                }
                catch (Exception)
                {

                }
            }
            return durationInMinutes;
        }

        /// <summary>
        /// Builds the next-leg line. The fields are STD date (yyyyMMdd), STD time and STA time
        /// (HHmm), flight number, five airports, ten crew codes, fourteen empty fields, passenger
        /// counts, and then the crew-plan figures. The receiver reads fields by position, so
        /// adding, removing or reordering any of them shifts every field after it.
        /// </summary>
        private static string GetFLTNextLegData(ScheduledFlight schFlight, RegisteredFlight crewFlight)
        {
            // Every field, including the last, ends with a semicolon. A flight with all values
            // empty still produces the full run of separators, so positions stay fixed.
            StringBuilder strFlightInfo = new StringBuilder();
            // Date and time are formatted from the DateTime as it is, with no time-zone conversion
            // here. A departure at 07:30 gives 0730 in the time field.
            DateTime StdValue = schFlight.ScheduledTimeOfDeparture;
            strFlightInfo.AppendFormat("{0};",
                StdValue.ToString("yyyyMMdd")); //yyyyMMdd  STDDate
            strFlightInfo.AppendFormat("{0};",
                StdValue.ToString("HHmm")); // HHmm  STDTime
            // Only the time of arrival is written, not its date. An arrival after midnight
            // therefore reads earlier than the departure, for example 2330 out and 0115 in.
            DateTime StaValue = schFlight.ScheduledTimeOfArrival;
            strFlightInfo.AppendFormat("{0};",
                StaValue.ToString("HHmm")); //HHmm  STATime

            strFlightInfo.AppendFormat("{0};", schFlight.CommercialFlightNumber); //string  FLT
            // Five airport fields: origin, destination, two alternates and en-route, each empty
            // when that role is absent.
            strFlightInfo.AppendFormat("{0};", GetAirports(schFlight)); //ADEP;ADEST;ALTN1 ;ALTN2 ;DALTN
            // Ten crew code fields in a fixed order, each empty where the role is absent.
            strFlightInfo.AppendFormat("{0};", GetCrew(schFlight)); //PIC; COP
            // Fourteen semicolons, which emit empty positional fields in place of the catalogue and
            // seat columns.
            strFlightInfo.AppendFormat("{0}", ";;;;;;;;;;;;;;"); 

            //CATALOG_CODE;SEATS;DEADHEAD_SEATS;MALE;FEMALE;CHILD;INFANTS
            strFlightInfo.AppendFormat("{0};", GetPax(schFlight)); //PAX;MALE;FEMALE;CHILD;INFANT;ADULT

            // These default to empty, so a flight without a crew plan still emits all eight
            // trailing fields and every position stays in place.
            string flightLevel = "";
            string duration = "";
            string durationFuel = "";
            string maxFuel = "";
            string minFuel = "";
            string actualFuel = "";
            string gainLoss = "";
            string routeName = "";

            if (crewFlight != null && crewFlight.FlightPlan != null)
            {
                FlightRegistrationServiceReference.FlightPlan crewFlightPlan = crewFlight.FlightPlan;

                if (crewFlightPlan.RouteInformation != null)
                {
                    // Flight level and route name are read only when route information exists;
                    // otherwise both stay empty.
                    flightLevel = crewFlightPlan.RouteInformation.InitialFlightLevel.ToString();
                    routeName = crewFlightPlan.RouteInformation.RouteName;
                }

                // Only four fuel types feed the line. Mgross gives actual fuel, Total gives both
                // duration and duration fuel, Decomp gives max fuel, and Mre gives min fuel. The
                // other listed types, and any unlisted type, change nothing. A repeated type
                // overwrites the earlier value.
                if (crewFlightPlan.FuelInformation != null && crewFlightPlan.FuelInformation.FuelList.Any())
                {
                    foreach (FlightRegistrationServiceReference.Fuel fuel in crewFlightPlan.FuelInformation.FuelList)
                    {
                        switch (fuel.Type)
                        {
                            case FlightRegistrationServiceReference.FuelType.Mgross:
                                {
                                    actualFuel = fuel.EstimatedWeight.ToString();
                                    break;
                                }

                            case FlightRegistrationServiceReference.FuelType.Total:
                                {
                                    duration = fuel.DurationInMinutes.ToString();
                                    durationFuel = fuel.EstimatedWeight.ToString();
                                    break;
                                }

                            case FlightRegistrationServiceReference.FuelType.Taxi:
                                {
                                    break;
                                }

                            case FlightRegistrationServiceReference.FuelType.Fuel:
                                {
                                    break;
                                }

                            case FlightRegistrationServiceReference.FuelType.Taski:
                                {
                                    break;
                                }

                            case FlightRegistrationServiceReference.FuelType.Fatw:
                                {
                                    break;
                                }

                            case FlightRegistrationServiceReference.FuelType.Fapw:
                                {
                                    break;
                                }

                            case FlightRegistrationServiceReference.FuelType.Decomp:
                                {
                                    maxFuel = fuel.EstimatedWeight.ToString();
                                    break;
                                }

                            case FlightRegistrationServiceReference.FuelType.Mre:
                                {
                                    minFuel = fuel.EstimatedWeight.ToString();
                                    break;
                                }

                            case FlightRegistrationServiceReference.FuelType.Center:
                                {
                                    break;
                                }

                            case FlightRegistrationServiceReference.FuelType.TaxiA:
                                {
                                    break;
                                }

                            case FlightRegistrationServiceReference.FuelType.Fpbu:
                                {
                                    break;
                                }
                        }
                    }
                }

                if (crewFlightPlan.AdditionalFlightPlanInformation != null)
                {
                    // Gain/loss is written as its ToString text and is read only when the
                    // additional plan information exists.
                    gainLoss = crewFlightPlan.AdditionalFlightPlanInformation.GainLoss.ToString();
                }
            }

            // The values are appended in this order: flight level, duration, duration fuel, min
            // fuel, max fuel, actual fuel, gain/loss, route name. Each one is followed by a
            // semicolon.
            strFlightInfo.AppendFormat("{0};{1};{2};{3};{4};{5};{6};{7};",
                flightLevel, duration, durationFuel, minFuel, maxFuel, actualFuel, gainLoss, routeName); // FL,DESTMIN,DESTBFUEL,DESTMINFUEL,DESTMAXFUEL,DESTACTFUEL,DESTGL,ROUTKEY; //, REGISTRATION_TYPE;REPORTING_POINT;REPORTING_POINT_CREW;REPORTING_POINT_PAX;REPORTING_POINT_OTMS
            return strFlightInfo.ToString();
        }

        /// <summary>
        /// Returns the five airport ICAO codes as one semicolon-joined text in the order origin,
        /// destination, alternate 1, alternate 2, en-route. A role absent from the list stays
        /// empty, and a repeated role keeps the last code. A flight with only origin X and
        /// destination Y gives X;Y;;;.
        /// </summary>
        private static string GetAirports(ScheduledFlight flight)
        {            
            string originAerodrome = "";
            string destinationAerodrome = "";
            string alternateAerodrome1 = "";
            string alternateAerodrome2 = "";
            string enrouteAerodrome = "";

            foreach (RetrieveScheduledFlightServiceReference.Airport airport in flight.Airports)
            {
                switch (airport.Type)
                {
                    case AirportType.Origin:
                        {
                            originAerodrome = airport.Icao;
                            break;
                        }

                    case AirportType.Destination:
                        {
                            destinationAerodrome = airport.Icao;
                            break;
                        }

                    case AirportType.Alternate1:
                        {
                            alternateAerodrome1 = airport.Icao;
                            break;
                        }

                    case AirportType.Alternate2:
                        {
                            alternateAerodrome2 = airport.Icao;
                            break;
                        }

                    case AirportType.Enroute:
                        {
                            enrouteAerodrome = airport.Icao;
                            break;
                        }
                }
            }

            // No trailing semicolon is added here; GetFLTNextLegData appends it after this text.
            return String.Format("{0};{1};{2};{3};{4}", originAerodrome, destinationAerodrome, alternateAerodrome1,
                alternateAerodrome2, enrouteAerodrome);
        }

        /// <summary>
        /// Returns six semicolon-joined values: the total, then the male, female, child, infant and
        /// unknown counts. The total adds every matched entry, while each type field holds only the
        /// last entry of that type. Types not present stay empty rather than 0. Male 50, Female 40
        /// and Child 5 give 95;50;40;5;;. Two Male entries of 10 and 20 give a total of 30 with
        /// male 20.
        /// </summary>
        private static string GetPax(ScheduledFlight flight)
        {
            int quantity = 0;
            string male = "";
            string female = "";
            string child = "";
            string infant = "";
            string unknown = "";

            foreach (Pax pax in flight.Passenger)
            {
                switch (pax.Type)
                {                   
                    case PaxType.Male:
                        quantity += pax.Quantity;
                        male = pax.Quantity.ToString();
                        break;

                    case PaxType.Female:
                        quantity += pax.Quantity;
                        female = pax.Quantity.ToString();
                        break;

                    case PaxType.Child:
                        quantity += pax.Quantity;
                        child = pax.Quantity.ToString();
                        break;

                    case PaxType.Infant:
                        quantity += pax.Quantity;
                        infant = pax.Quantity.ToString();
                        break;

                    case PaxType.Unknown:
                        quantity += pax.Quantity;
                        unknown = pax.Quantity.ToString();
                        break;
                }
            }

            return String.Format("{0};{1};{2};{3};{4};{5}", quantity.ToString(), male, female, child, infant, unknown);
        }

        /// <summary>
        /// Returns ten semicolon-joined crew codes in the order CMD/PIC, COP/FO, ACM, ACM2, then
        /// CA1 to CA6. The type is upper-cased before matching, so pic and PIC fill the same slot.
        /// Unmatched types are ignored, and a repeated type keeps the last code. PIC A and FO B
        /// alone give A;B;;;;;;;;.
        /// </summary>
        private static string GetCrew(ScheduledFlight flight)
        {
            string pic = "";
            string pilot = "";
            string acm1 = "";
            string acm2 = "";
            string ca1 = "";
            string ca2 = "";
            string ca3 = "";
            string ca4 = "";
            string ca5 = "";
            string ca6 = "";

            foreach (RetrieveScheduledFlightServiceReference.Crew crew in flight.Crew)
            {
                switch (crew.Type.ToUpper())
                {
                    case "CMD":
                    case "PIC":
                        {
                            pic = crew.Code;
                            break;
                        }

                    case "COP":
                    case "FO":
                        {
                            pilot = crew.Code;
                            break;
                        }

                    case "ACM":
                        {
                            acm1 = crew.Code;
                            break;
                        }

                    case "ACM2":
                        {
                            acm2 = crew.Code;
                            break;
                        }

                    case "CA1":
                        {
                            ca1 = crew.Code;
                            break;
                        }

                    case "CA2":
                        {
                            ca2 = crew.Code;
                            break;
                        }

                    case "CA3":
                        {
                            ca3 = crew.Code;
                            break;
                        }

                    case "CA4":
                        {
                            ca4 = crew.Code;
                            break;
                        }

                    case "CA5":
                        {
                            ca5 = crew.Code;
                            break;
                        }

                    case "CA6":
                        {
                            ca6 = crew.Code;
                            break;
                        }
                }
            }

            return String.Format("{0};{1};{2};{3};{4};{5};{6};{7};{8};{9}", pic, pilot, acm1, acm2, ca1, ca2, ca3, ca4, ca5, ca6);
        }

        /// <summary>
        /// Sets AircraftLoad from the scheduled flight's loads and masses. Only a Load entry,
        /// stored as cargo, and a PayWeight mass, stored as payload, are used. The mass loop runs
        /// second, so a PayWeight entry replaces a cargo value set before it. Within each loop the
        /// last matching entry wins.
        /// </summary>
        private static EScheduledFlightAuto LoadAircraftLoad(ScheduledFlight flight, EScheduledFlightAuto flightData)
        {
            if (flight.AircraftLoad != null && flight.AircraftLoad.Any())
            {
                foreach (RetrieveScheduledFlightServiceReference.Load load in flight.AircraftLoad)
                {
                    // Each entry starts in pounds and switches to kilograms only for the KG unit;
                    // any other unit stays in pounds.
                    IMassUnit loadMassUnit = new Pound();
                    if (load.Unit.Equals(RetrieveScheduledFlightServiceReference.LoadUnit.KG))
                    {
                        loadMassUnit = new Kilogram();
                    }

                    // The load type is cast to the service's LoadType before the switch. Only Load
                    // is mapped; other types are skipped.
                    switch ((RetrieveScheduledFlightServiceReference.LoadType)load.Type)
                    {
                        case RetrieveScheduledFlightServiceReference.LoadType.Load:
                            {
                                flightData.AircraftLoad = new EAircraftLoad(ELoadTypes.Cargo, load.Value, loadMassUnit);
                                break;
                            }
                    }

                    continue;
                }
            }

            // This loop runs after the loads, so a payload found here takes the place of a cargo
            // value set above.
            if (flight.AircraftMass != null && flight.AircraftMass.Any())
            {
                foreach (RetrieveScheduledFlightServiceReference.Mass mass in flight.AircraftMass)
                {
                    IMassUnit loadMassUnit = new Pound();
                    if (mass.Unit.Equals(RetrieveScheduledFlightServiceReference.MassUnit.KG))
                    {
                        loadMassUnit = new Kilogram();
                    }

                    switch (mass.Type)
                    {
                        case RetrieveScheduledFlightServiceReference.MassType.PayWeight:
                            {
                                flightData.AircraftLoad = new EAircraftLoad(ELoadTypes.Payload, mass.Value, loadMassUnit);
                                break;
                            }
                    }               
                }
            }

            return flightData;
        }

        /// <summary>
        /// Fills CbAircraftLoad from the crew plan. A Load entry sets cargo, and later Load entries
        /// overwrite it. A PayWeight mass is used only when it is above zero and CbAircraftLoad is
        /// still null, so a cargo value takes precedence over payload here, the reverse of
        /// LoadAircraftLoad. The other listed types do nothing, and null arrays are skipped.
        /// </summary>
        private static EScheduledFlightAuto LoadLoadAndMass(
            FlightRegistrationServiceReference.Load[] loads, FlightRegistrationServiceReference.Mass[] mass, EScheduledFlightAuto flightData)
        {
            if (loads != null)
            {
                foreach (var load in loads)
                {
                    IMassUnit loadMassUnit = new Pound();
                    if (load.Unit.Equals(RetrieveScheduledFlightServiceReference.LoadUnit.KG))
                    {
                        loadMassUnit = new Kilogram();
                    }

                    switch (load.Type)
                    {
                        case FlightRegistrationServiceReference.LoadType.Seats:
                            {
                                // Not used
                                break;
                            }

                        case FlightRegistrationServiceReference.LoadType.DeadheadSeats:
                            {
                                // Not used
                                break;
                            }

                        case FlightRegistrationServiceReference.LoadType.Male:
                            {
                                // Not used
                                break;
                            }

                        case FlightRegistrationServiceReference.LoadType.Load:
                            {
                                flightData.CbAircraftLoad = new EAircraftLoad(ELoadTypes.Cargo, load.Value, loadMassUnit); 
                                break;
                            }

                        case FlightRegistrationServiceReference.LoadType.Female:
                            {
                                // Not used
                                break;
                            }

                        case FlightRegistrationServiceReference.LoadType.Child:
                            {
                                // Not used
                                break;
                            }

                        case FlightRegistrationServiceReference.LoadType.Infant:
                            {
                                // Not used
                                break;
                            }
                    }

                }
            }

            if (mass != null)
            {
                foreach (var massEntry in mass)
                {
                    IMassUnit loadMassUnit = new Pound();
                    if (massEntry.Unit.Equals(RetrieveScheduledFlightServiceReference.LoadUnit.KG))
                    {
                        loadMassUnit = new Kilogram();
                    }

                    switch (massEntry.Type)
                    {
                        case FlightRegistrationServiceReference.MassType.Standard:
                            {
                                // Not used
                                break;
                            }

                        case FlightRegistrationServiceReference.MassType.PayWeight:
                            {
                                // Example: a payload of 0 is skipped. A payload of 1200 is stored
                                // only if no cargo was set above and no earlier PayWeight entry
                                // was stored.
                                if (massEntry.Value > 0 && flightData.CbAircraftLoad == null)
                                {
                                    flightData.CbAircraftLoad = new EAircraftLoad(ELoadTypes.Payload, massEntry.Value, loadMassUnit);
                                }
                                break;
                            }

                        case FlightRegistrationServiceReference.MassType.EstZeroFuel:
                            {
                                // Not used
                                break;
                            }

                        case FlightRegistrationServiceReference.MassType.Pax:
                            {
                                // Not used
                                break;
                            }
                    }
                }
            }

            return flightData;
        }

        /// <summary>
        /// Maps the scheduled flight's ATC flight type to a letter: Schedule gives S, NotScheduled
        /// N, General G, Military M and NotDefined X. NotSet, an absent info block and any other
        /// value give an empty string.
        /// </summary>
        private static string LoadTypeOfFlight(RetrieveScheduledFlightServiceReference.ScheduledFlight flight)
        {
            string typeOfFlight = "";

            if ((flight.AdditionalFlightPlanInfo?.AirTrafficControlTypeOfFlight) != null)
            {
                switch (flight.AdditionalFlightPlanInfo.AirTrafficControlTypeOfFlight)
                {
                    case ATCFlightType.NotSet:
                        {
                            break;
                        }

                    case ATCFlightType.Schedule:
                        {
                            typeOfFlight = "S";
                            break;
                        }

                    case ATCFlightType.NotScheduled:
                        {
                            typeOfFlight = "N";
                            break;
                        }

                    case ATCFlightType.General:
                        {
                            typeOfFlight = "G";
                            break;
                        }

                    case ATCFlightType.Military:
                        {
                            typeOfFlight = "M";
                            break;
                        }

                    case ATCFlightType.NotDefined:
                        {
                            typeOfFlight = "X";
                            break;
                        }
                }
            }

            return typeOfFlight;
        }

        /// <summary>
        /// Applies the same letter mapping as the overload above to the registered plan's type of
        /// flight. The result goes to CbTypeOfFlight.
        /// </summary>
        private static string LoadTypeOfFlight(FlightRegistrationServiceReference.FlightPlan flightPlan)
        {
            string typeOfFlight = "";

            if (flightPlan.AdditionalFlightPlanInformation?.TypeOfFlight != null)
            {
                switch (flightPlan.AdditionalFlightPlanInformation.TypeOfFlight)
                {
                    case FlightRegistrationServiceReference.ATCTypeOfFlight.NotSet:
                        {
                            break;
                        }

                    case FlightRegistrationServiceReference.ATCTypeOfFlight.Schedule:
                        {
                            typeOfFlight = "S";
                            break;
                        }

                    case FlightRegistrationServiceReference.ATCTypeOfFlight.NotScheduled:
                        {
                            typeOfFlight = "N";
                            break;
                        }

                    case FlightRegistrationServiceReference.ATCTypeOfFlight.General:
                        {
                            typeOfFlight = "G";
                            break;
                        }

                    case FlightRegistrationServiceReference.ATCTypeOfFlight.Military:
                        {
                            typeOfFlight = "M";
                            break;
                        }

                    case FlightRegistrationServiceReference.ATCTypeOfFlight.NotDefined:
                        {
                            typeOfFlight = "X";
                            break;
                        }
                }
            }

            return typeOfFlight;
        }

        /// <summary>
        /// Copies each airport's ICAO code into Dep, Dest, Alt1, Alt2 or Dalt by role. Roles absent
        /// from the list leave their property untouched, and a repeated role keeps the last code.
        /// </summary>
        private static EScheduledFlightAuto LoadAirports(ScheduledFlight flight, EScheduledFlightAuto flightData)
        {
            foreach (RetrieveScheduledFlightServiceReference.Airport airport in flight.Airports)
            {
                switch (airport.Type)
                {
                    case RetrieveScheduledFlightServiceReference.AirportType.Origin:
                        {
                            flightData.Dep = airport.Icao;
                            break;
                        }

                    case RetrieveScheduledFlightServiceReference.AirportType.Destination:
                        {
                            flightData.Dest = airport.Icao;
                            break;
                        }

                    case RetrieveScheduledFlightServiceReference.AirportType.Alternate1:
                        {
                            flightData.Alt1 = airport.Icao;
                            break;
                        }

                    case RetrieveScheduledFlightServiceReference.AirportType.Alternate2:
                        {
                            flightData.Alt2 = airport.Icao;
                            break;
                        }

                    case RetrieveScheduledFlightServiceReference.AirportType.Enroute:
                        {
                            flightData.Dalt = airport.Icao;
                            break;
                        }
                }
            }

            return flightData;
        }

        /// <summary>
        /// Returns the ICAO code of the airport with the given role. It returns an empty string
        /// when the array is null or empty, or when no airport has that role.
        /// </summary>
        private static string LoadAirportIdentifier(
            FlightRegistrationServiceReference.Airport[] airports,
            FlightRegistrationServiceReference.AirportType type)
        {
            if (airports != null && airports.Any())
            {
                // FirstOrDefault takes the first match in array order, so a second airport with
                // the same role is ignored.
                var airport = airports.Where(a => a.Type == type).FirstOrDefault();

                if (airport != null)
                {
                    return airport.ICAOCode;
                }
            }

            return "";
        }

        /// <summary>
        /// Sets the per-type passenger counts from the scheduled flight, with the Unknown type
        /// stored as Adult. Pax is zeroed first, and the loop assigns only the per-type counts. A
        /// repeated type keeps the last quantity.
        /// </summary>
        private static EScheduledFlightAuto LoadPax(ScheduledFlight flight, EScheduledFlightAuto flightData)
        {
            flightData.Pax = 0;

            foreach (RetrieveScheduledFlightServiceReference.Pax pax in flight.Passenger)
            {
                switch (pax.Type)
                {
                    case RetrieveScheduledFlightServiceReference.PaxType.Male:
                        {
                            flightData.Male = pax.Quantity;
                            break;
                        }

                    case RetrieveScheduledFlightServiceReference.PaxType.Female:
                        {
                            flightData.Female = pax.Quantity;
                            break;
                        }

                    case RetrieveScheduledFlightServiceReference.PaxType.Child:
                        {
                            flightData.Child = pax.Quantity;
                            break;
                        }

                    case RetrieveScheduledFlightServiceReference.PaxType.Infant:
                        {
                            flightData.Infant = pax.Quantity;
                            break;
                        }

                    case RetrieveScheduledFlightServiceReference.PaxType.Unknown:
                        {
                            flightData.Adult = pax.Quantity;
                            break;
                        }
                }
            }
            return flightData;
        }

        /// <summary>
        /// Sets CbPax from the plan's stated total rather than from a sum of the list, then sets
        /// the per-type Cb counts, with Unknown stored as CbAdult. A null passenger block leaves
        /// every Cb count as it was.
        /// </summary>
        private static  EScheduledFlightAuto LoadPax(FlightRegistrationServiceReference.PassengerInformation passengerInformation,
            EScheduledFlightAuto flightData)
        {
            if (passengerInformation != null)
            {
                flightData.CbPax = passengerInformation.PassengerTotal;

                foreach (FlightRegistrationServiceReference.Passenger passenger in passengerInformation.PassengerList)
                {
                    switch (passenger.Type)
                    {
                        case FlightRegistrationServiceReference.PassengerType.Male:
                            {
                                flightData.CbMale = passenger.Quantity;
                                break;
                            }

                        case FlightRegistrationServiceReference.PassengerType.Female:
                            {
                                flightData.CbFemale = passenger.Quantity;
                                break;
                            }

                        case FlightRegistrationServiceReference.PassengerType.Child:
                            {
                                flightData.CbChild = passenger.Quantity;
                                break;
                            }

                        case FlightRegistrationServiceReference.PassengerType.Infant:
                            {
                                flightData.CbInfant = passenger.Quantity;
                                break;
                            }

                        case FlightRegistrationServiceReference.PassengerType.Unknown:
                            {
                                flightData.CbAdult = passenger.Quantity;
                                break;
                            }
                    }
                }
            }

            return flightData;
        }

        /// <summary>
        /// Fills the crew properties with the same matching as GetCrew. The type is upper-cased,
        /// CMD goes with PIC and COP with FO, unmatched types are ignored, and the last entry of a
        /// type wins.
        /// </summary>
        private static EScheduledFlightAuto LoadCrew(ScheduledFlight flight, EScheduledFlightAuto flightData)
        {
            foreach (RetrieveScheduledFlightServiceReference.Crew crew in flight.Crew)
            {
                switch (crew.Type.ToUpper())
                {
                    case "CMD":
                    case "PIC":
                        {
                            flightData.Cmd = crew.Code; // PIC
                            break;
                        }

                    case "COP":
                    case "FO":
                        {
                            flightData.Cop = crew.Code; // FO
                            break;
                        }

                    case "ACM":
                        {
                            flightData.Acm = crew.Code;
                            break;
                        }

                    case "ACM2":
                        {
                            flightData.Acm2 = crew.Code;
                            break;
                        }

                    case "CA1":
                        {
                            flightData.Ca1 = crew.Code;
                            break;
                        }

                    case "CA2":
                        {
                            flightData.Ca2 = crew.Code;
                            break;
                        }

                    case "CA3":
                        {
                            flightData.Ca3 = crew.Code;
                            break;
                        }

                    case "CA4":
                        {
                            flightData.Ca4 = crew.Code;
                            break;
                        }

                    case "CA5":
                        {
                            flightData.Ca5 = crew.Code;
                            break;
                        }

                    case "CA6":
                        {
                            flightData.Ca6 = crew.Code;
                            break;
                        }
                }
            }

            return flightData;
        }

        /// <summary>
        /// Writes the Cb crew properties from the crew plan, with the same matching rules. A null
        /// crew block changes nothing.
        /// </summary>
        private static EScheduledFlightAuto LoadCrew(FlightRegistrationServiceReference.CrewInformation crews, EScheduledFlightAuto flightData)
        {
            if (crews != null)
            {
                foreach (FlightRegistrationServiceReference.Crew crew in crews.CrewList)
                {
                    switch (crew.Type.ToUpper())
                    {
                        case "CMD":
                        case "PIC":
                            {
                                flightData.CbCmd = crew.Code; // PIC
                                break;
                            }

                        case "COP":
                        case "FO":
                            {
                                flightData.CbCop = crew.Code; // FO
                                break;
                            }

                        case "ACM":
                            {
                                flightData.CbAcm = crew.Code;
                                break;
                            }

                        case "ACM2":
                            {
                                flightData.CbAcm2 = crew.Code;
                                break;
                            }

                        case "CA1":
                            {
                                flightData.CbCa1 = crew.Code;
                                break;
                            }

                        case "CA2":
                            {
                                flightData.CbCa2 = crew.Code;
                                break;
                            }

                        case "CA3":
                            {
                                flightData.CbCa3 = crew.Code;
                                break;
                            }

                        case "CA4":
                            {
                                flightData.CbCa4 = crew.Code;
                                break;
                            }

                        case "CA5":
                            {
                                flightData.CbCa5 = crew.Code;
                                break;
                            }

                        case "CA6":
                            {
                                flightData.CbCa6 = crew.Code;
                                break;
                            }
                    }
                }
            }

            return flightData;
        }

        #region Legacy code for testing use

        /// <summary>
        /// Service request to Get a "clean" flight, clean in the sense of not having
        /// any data already related to it. 
        /// Retrieves flight base on PPS id
        /// </summary>
        /// <param name="user">IUser</param>
        /// <returns>FlighInfo type EScheduledFlightAuto</returns>
        public static IEnumerable<IEScheduledFlightAuto> GetFlightsForAutoUpload(IUser user)
        {
            List<EScheduledFlightAuto> filteredflights = new List<EScheduledFlightAuto>();
            // Only the registered-flight request uses this 36-hour window; the legacy request is
            // made by account name alone.
            DateTime fromDate = DateTime.UtcNow.AddHours(0);
            DateTime toDate = DateTime.UtcNow.AddHours(36);

            LegacyScheduledFlightServiceReference.clsFlightInfoPPS[] flights = null;

            using (var client = WebServiceFactoryFacade.GetLegacyScheduledFlightService())
            {
                // ToArray materializes the legacy records while the client is still open.
                flights = client.RetrieveLegacyScheduledFlights(user.CurrentAccount.Name).ToArray();
            }            

            List<RegisteredFlight> crewFlights;
            Dictionary<int, RegisteredFlight> crewFlightDictionary;

            using (var client = WebServiceFactoryFacade.GetFlightRegistrationService(user))
            {
                crewFlights = client.GetRegisteredFlights(fromDate, toDate).ToList();
            }            

            // Uses the same indexing rules as the newer method: positive ids only, recalculated
            // plans skipped, and the first plan kept for each id.
            crewFlightDictionary = new Dictionary<int, RegisteredFlight>();
            foreach (RegisteredFlight item in crewFlights)
            {
                bool recalculated = item.FlightPlan.RecalculationInformation != null &&
                    item.FlightPlan.RecalculationInformation.IsRecalculated;
                int scheduledFlightId = item.FlightPlan.ScheduleFlightInformation.ScheduledFlightId;

                if (scheduledFlightId > 0 && !recalculated)
                {
                    if (!crewFlightDictionary.ContainsKey(scheduledFlightId))
                    {
                        crewFlightDictionary.Add(scheduledFlightId, item);
                    }
                }
            }

            if (flights != null)
            {
                foreach (LegacyScheduledFlightServiceReference.clsFlightInfoPPS item in flights)
                {
                    RegisteredFlight crewFlight = null;
                    
                    // IDs of zero or below get a null crew flight.
                    if (item.ID > 0 && crewFlightDictionary.ContainsKey(item.ID))
                    {
                        crewFlight = crewFlightDictionary[item.ID];
                    }

                    filteredflights.Add(GetFlight(item, crewFlight));
                }
            }

            return filteredflights.ToArray();
        }

        /// <summary>
        /// Copies the legacy record's fields into a new entity, parsing text counts and times along
        /// the way. It then applies the same crew-plan overlay as the newer GetFlight, which
        /// replaces many of the Cb values copied here when a plan is present.
        /// </summary>
        public static EScheduledFlightAuto GetFlight(
            LegacyScheduledFlightServiceReference.clsFlightInfoPPS flight, RegisteredFlight crewFlight)
        {
            // Every legacy cargo value is taken as pounds.
            var loadMassUnit = new Pound();
            // The next-leg line is built from the legacy record before any field is copied, so
            // later changes to the entity do not reach it.
            EScheduledFlightAuto flightdata = new EScheduledFlightAuto(GetFLTNextLegData(flight), flight.UNIQUEGUID);
            flightdata.Acft = flight.ACFT;
            flightdata.Acm = flight.ACM;
            flightdata.Acm2 = flight.ACM2;
            flightdata.Alt1 = flight.ALT1;
            flightdata.Alt2 = flight.ALT2;
            flightdata.FilingRouteKey = flight.TelrerexRouteKey;
            flightdata.AtcCallsign = flight.ATCCallsign;
            flightdata.Automan = flight.AUTOMAN;
            flightdata.Ca1 = flight.CA1;
            flightdata.Ca2 = flight.CA2;
            flightdata.Ca3 = flight.CA3;
            flightdata.Ca4 = flight.CA4;
            flightdata.Ca5 = flight.CA5;
            flightdata.Ca6 = flight.CA6;
            flightdata.AircraftLoad = new EAircraftLoad(ELoadTypes.Cargo, flight.CARGO, loadMassUnit);
            flightdata.CbAcft = flight.CBACFT;
            flightdata.CbAcm = flight.CBACM;
            flightdata.CbAcm2 = flight.CBACM2;
            flightdata.CbAlt1 = flight.CBALT1;
            flightdata.CbAlt2 = flight.CBALT2;
            flightdata.CbAutoMan = flight.CBAutoMan;
            flightdata.CbCa1 = flight.CBCA1;
            flightdata.CbCa2 = flight.CBCA2;
            flightdata.CbCa3 = flight.CBCA3;
            flightdata.CbCa4 = flight.CBCA4;
            flightdata.CbCa5 = flight.CBCA5;
            flightdata.CbCa6 = flight.CBCA6;
            // Text counts go through ParseIntString, so empty or non-numeric text becomes 0.
            flightdata.CbChild = ParseIntString(flight.CBCHILD);
            flightdata.CbCmd = flight.CBCMD;
            flightdata.CbCop = flight.CBCOP;
            flightdata.CbDep = flight.CBDEP;
            flightdata.CbDest = flight.CBDEST;
            // Fuel and route figures are copied as the legacy record holds them. The crew-plan
            // block below replaces CbDestMin but none of the other CbDest fuel figures.
            flightdata.CbDestActFuel = flight.CBDESTACTFUEL;
            flightdata.CbDestBfl = flight.CBDESTBFL;
            flightdata.CbDestBfuel = flight.CBDESTBFUEL;
            flightdata.CbDestCustDiff = flight.CBDESTCUSTDIFF;
            flightdata.CbDestGl = flight.CBDESTGL;
            flightdata.CbDestMaxFuel = flight.CBDESTMAXFUEL;
            flightdata.CbDestMin = flight.CBDESTMIN;
            flightdata.CbDestMinFuel = flight.CBDESTMINFUEL;
            flightdata.CbDestRouteId = flight.CBRouteId;
            flightdata.CbFemale = ParseIntString(flight.CBFEMALE);
            flightdata.CbFl = flight.CBFL;
            flightdata.CbFlightLogId = flight.CBFlightLogID;
            flightdata.CbGuid = flight.CBGuid;
            flightdata.CbInfant = ParseIntString(flight.CBINFANT);
            flightdata.CbMale = ParseIntString(flight.CBMALE);

            // This check runs after the per-type Cb counts are set and before CbPax is assigned.
            // If TotalCbPax is 0 and CBPAX is 120, CbAdult becomes 120.
            if (flightdata.TotalCbPax == 0)
            {
                flightdata.CbAdult = ParseIntString(flight.CBPAX);
            }

            // CbPax is set to the parsed CBPAX even when that count was also copied into CbAdult.
            // A crew plan with passenger information replaces it below.
            flightdata.CbPax = ParseIntString(flight.CBPAX);
            flightdata.CbRouteKey = flight.CBRouteKey;
            // Optional legacy times go through ParseDateTimeStringNull, so empty text gives null
            // rather than DateTime.MinValue.
            flightdata.CbLastOptimizedRouteTime = ParseDateTimeStringNull(flight.CBLastOptimizedRouteTime);
            flightdata.CbAtcRoute = flight.CBATCRoute;
            flightdata.CbRouteId = flight.CBRouteId;
            flightdata.CbRouteName = flight.CBRouteName;
            flightdata.CbRouteRemarks = flight.CBRouteRemarks;
            flightdata.CbRouteSource = flight.RouteSource;
            flightdata.CbSta = ParseDateTimeStringNull(flight.CBSTA);
            // Unparseable text gives DateTime.MinValue, because ParseDateTimeString falls back to
            // the default date.
            flightdata.CbStd = ParseDateTimeString(flight.CBSTD);
            flightdata.CbUploadTime = ParseDateTimeStringNull(flight.CBUploadTime);
            flightdata.Child = flight.CHILD;
            flightdata.Cmd = flight.CMD;
            flightdata.Cop = flight.COP;
            flightdata.Dep = flight.DEP;
            flightdata.Dest = flight.DEST;
            flightdata.Female = flight.FEMALE;
            flightdata.Fl = flight.FL;
            flightdata.Flt = flight.FLT;
            flightdata.CommercialFlightNumber = flight.FLT;
            flightdata.FpAcft = flight.FPACFT;
            flightdata.FpAlt1 = flight.FPALT1;
            flightdata.FpAlt2 = flight.FPALT2;
            flightdata.FpDep = flight.FPDEP;
            flightdata.FpDest = flight.FPDEST;
            flightdata.FpFl = flight.FPFL;
            flightdata.FpRoute = flight.FPRoute;
            flightdata.FpStd = flight.FPSTD;
            // FPSTATUS is upper-cased here and may be replaced by the crew plan's filing status
            // below.
            flightdata.FilingStatus = flight.FPSTATUS.ToUpper();
            flightdata.Id = flight.ID;
            flightdata.ExternalFlightId = "";
            flightdata.Infant = flight.INFANT;
            flightdata.Male = flight.MALE;

            // The same fallback applies to the scheduled counts: with TotalPax at 0, the whole PAX
            // count goes into Adult.
            if (flightdata.TotalPax == 0)
            {
                flightdata.Adult = flight.PAX;
            }

            flightdata.Pax = flight.PAX;
            flightdata.PpsName = flight.PPSNAME;
            flightdata.Sta = ParseDateTimeStringNull(flight.STA);
            flightdata.Std = ParseDateTimeString(flight.STD);
            // Legacy records provide no flight type here, so the field is left empty.
            flightdata.TypeOfFlight = "";

            // This overlay is the same as in the newer GetFlight. Values assigned here overwrite
            // the legacy Cb fields set above.
            if (crewFlight != null && crewFlight.FlightPlan != null)
            {
                FlightRegistrationServiceReference.FlightPlan crewFlightPlan = crewFlight.FlightPlan;
                
                flightdata.CbTypeOfFlight = LoadTypeOfFlight(crewFlightPlan);
                flightdata.CbAutoMan = crewFlightPlan.ScheduleFlightInformation.AutomaticProcessing ? "AUTO" : "MAN";
                flightdata.CbAcft = crewFlightPlan.AircraftInformation.AircraftRegistration;
                flightdata.CbDep = LoadAirportIdentifier(crewFlightPlan.Airports, FlightRegistrationServiceReference.AirportType.Origin);
                flightdata.CbDest = LoadAirportIdentifier(crewFlightPlan.Airports, FlightRegistrationServiceReference.AirportType.Destination);
                flightdata.CbAlt1 = LoadAirportIdentifier(crewFlightPlan.Airports, FlightRegistrationServiceReference.AirportType.Alternate1);
                flightdata.CbAlt2 = LoadAirportIdentifier(crewFlightPlan.Airports, FlightRegistrationServiceReference.AirportType.Alternate2);
                flightdata.CbDalt = LoadAirportIdentifier(crewFlightPlan.Airports, FlightRegistrationServiceReference.AirportType.Enroute);
                flightdata.CbStd = crewFlightPlan.FlightIdentification.ScheduledTimeOfDeparture;

                FlightRegistrationServiceReference.FlightPlanSummary crewFlightPlanSummary = crewFlightPlan.FlightPlanSummary;
                if (crewFlightPlanSummary != null)
                {
                    flightdata.CbEtd = crewFlightPlanSummary.EstimatedOffBlockTime;
                    flightdata.CbSta = crewFlightPlanSummary.ScheduledTimeOfArrival;
                    flightdata.CbEta = crewFlightPlanSummary.EstimatedTimeOfArrival;
                }

                // This replaces the CBDESTMIN value copied from the legacy record, and becomes 0
                // when no Total fuel entry exists.
                flightdata.CbDestMin = GetDurationInMinutes(crewFlightPlan);

                if (crewFlightPlan.AdditionalFlightPlanInformation != null)
                {
                    flightdata = LoadPax(crewFlightPlan.AdditionalFlightPlanInformation.PassengerInformation, flightdata);
                    flightdata = GetAndInsertDataFromFLTString(crewFlightPlan.AdditionalFlightPlanInformation.FLTAsString, flightdata);
                }

                if (crewFlightPlan.RouteInformation != null)
                {
                    flightdata.CbFl = crewFlightPlan.RouteInformation.InitialFlightLevel.ToString();
                    flightdata.CbRouteKey = crewFlightPlan.RouteInformation.ASRouteKey;
                    flightdata.OptimizedATCRoute = crewFlightPlan.RouteInformation.RouteOptimization.OptimizedRoute;
                    flightdata.CbLastOptimizedRouteTime = crewFlightPlan.RouteInformation.LatestRouteCalculationTime;
                    flightdata.CbAtcRoute = string.IsNullOrEmpty(flightdata.CbSpecifiedATCRouteForFiling)
                        ? crewFlightPlan.RouteInformation.RouteDescription
                        : flightdata.CbSpecifiedATCRouteForFiling;
                    flightdata.CbRouteId = crewFlightPlan.RouteInformation.RouteId;
                    flightdata.CbRouteName = crewFlightPlan.RouteInformation.RouteName;
                    flightdata.CbRouteRemarks = crewFlightPlan.RouteInformation.RouteRemarks;
                    flightdata.CbRouteSource = crewFlightPlan.RouteInformation.RouteSource;
                }

                if (crewFlightPlan.FilingInformation != null)
                {
                    flightdata.FilingFlightLevel = GetFilingFlightLevel(crewFlightPlan.FilingInformation);
                    flightdata.FilingRouteKey = crewFlightPlan.FilingInformation.ASFilingRouteKey;
                    flightdata.FilingStatus = crewFlightPlan.FilingInformation.FilingStatus.ToString().ToUpper();
                    flightdata.FilingTime = crewFlightPlan.FilingInformation.FilingTime;
                    flightdata.FilingDep = LoadAirportIdentifier(crewFlightPlan.FilingInformation.FilingAirports, FlightRegistrationServiceReference.AirportType.Origin);
                    flightdata.FilingDest = LoadAirportIdentifier(crewFlightPlan.FilingInformation.FilingAirports, FlightRegistrationServiceReference.AirportType.Destination);
                    flightdata.FilingAlt1 = LoadAirportIdentifier(crewFlightPlan.FilingInformation.FilingAirports, FlightRegistrationServiceReference.AirportType.Alternate1);
                    flightdata.FilingAlt2 = LoadAirportIdentifier(crewFlightPlan.FilingInformation.FilingAirports, FlightRegistrationServiceReference.AirportType.Alternate2);
                }

                flightdata = LoadCrew(crewFlightPlan.CrewInformation, flightdata);
                flightdata = LoadLoadAndMass(crewFlightPlan.LoadList, crewFlightPlan.MassList, flightdata);

                DateTime? uploadTimeFromBriefing = null;
                if (crewFlightPlan.CrewBriefingInformation != null)
                {
                    uploadTimeFromBriefing = crewFlightPlan.CrewBriefingInformation.UploadTime;
                }

                flightdata.CbUploadTime = uploadTimeFromBriefing;
            }

            return flightdata;
        }

        /// <summary>
        /// Parses the FLT text and copies runway, SID, STAR, approach and ATC-route settings into
        /// Cb fields. Most values are copied only when non-empty, so earlier values survive a blank
        /// field. UseSpecifiedATCRoutingForFiling and the three route-inclusion flags are copied on
        /// every call. Null or empty text leaves the entity unchanged.
        /// </summary>
        private static EScheduledFlightAuto GetAndInsertDataFromFLTString(string FLTAsString, EScheduledFlightAuto flightData)
        {
            if (!string.IsNullOrEmpty(FLTAsString))
            {
                // A new reader is created on each call, and GetFLTFileFromString turns the text
                // into the FLTFile whose properties are read below.
                FLTFileReader fileReader = new FLTFileReader();

                FLTFile flightFile = fileReader.GetFLTFileFromString(FLTAsString);

                if (!string.IsNullOrEmpty(flightFile.DepartureRunway))
                {
                    flightData.CbDepartureRunway = flightFile.DepartureRunway;
                }

                if (!string.IsNullOrEmpty(flightFile.DestinationRunway))
                {
                    flightData.CbDestinationRunway = flightFile.DestinationRunway;
                }

                if (!string.IsNullOrEmpty(flightFile.ALT1Runway))
                {
                    flightData.CbALT1Runway = flightFile.ALT1Runway;
                }

                if (!string.IsNullOrEmpty(flightFile.ALT2Runway))
                {
                    flightData.CbALT2Runway = flightFile.ALT2Runway;
                }

                if (!string.IsNullOrEmpty(flightFile.TOALTRunway))
                {
                    flightData.CbTOALTRunway = flightFile.TOALTRunway;
                }

                // A SID id is kept only when neither the SID inclusion flag nor the combined
                // SID/STAR flag is set.
                if (!flightFile.IncludeSIDInATCRoute && !flightFile.IncludeSIDSTARInATCRoute &&
                    !string.IsNullOrEmpty(flightFile.SIDId))
                {
                    flightData.CbSIDId = flightFile.SIDId;
                }

                if (!string.IsNullOrEmpty(flightFile.SIDSource))
                {
                    flightData.CbSIDSource = flightFile.SIDSource;
                }

                // The STAR id follows the same rule, using the STAR flag and the combined flag.
                if (!flightFile.IncludeSTARInATCRoute && !flightFile.IncludeSIDSTARInATCRoute &&
                    !string.IsNullOrEmpty(flightFile.STARId))
                {
                    flightData.CbSTARId = flightFile.STARId;
                }

                if (!string.IsNullOrEmpty(flightFile.STARSource))
                {
                    flightData.CbSTARSource = flightFile.STARSource;
                }

                // The approach path identifier is copied together with the approach id, even when
                // the path identifier itself is empty.
                if (!string.IsNullOrEmpty(flightFile.ApproachId))
                {
                    flightData.CbApproachId = flightFile.ApproachId;
                    flightData.CbApproachPathIdentifier = flightFile.ApproachPathIdentifier;
                }

                // This flag is copied whatever its value, overwriting the entity's previous
                // setting.
                flightData.UseSpecifiedATCRoutingForFiling = flightFile.UseSpecifiedATCRoutingForFiling;

                // The specified route is stored only when the flag is on and the route text is
                // non-empty. CbAtcRoute later prefers it over the plan's route description.
                if (flightFile.UseSpecifiedATCRoutingForFiling && !string.IsNullOrEmpty(flightFile.ATCRoute))
                {
                    flightData.CbSpecifiedATCRouteForFiling = flightFile.ATCRoute;
                }

                flightData.IncludeSIDSTARInATCRoute = flightFile.IncludeSIDSTARInATCRoute;
                flightData.IncludeSIDInATCRoute = flightFile.IncludeSIDInATCRoute;
                flightData.IncludeSTARInATCRoute = flightFile.IncludeSTARInATCRoute;
            }

            return flightData;
        }      

        /// <summary>
        /// Null or empty text gives a null time. Any other text is parsed and can still end up as
        /// DateTime.MinValue.
        /// </summary>
        private static DateTime? ParseDateTimeStringNull(string value)
        {
            return string.IsNullOrEmpty(value) ? new DateTime?() : ParseDateTimeString(value);
        }

        /// <summary>
        /// Tries three formats in turn. First comes the en-US general pattern of month/day/year
        /// with time to the second, then a compact fourteen-digit yyyyMMddHHmmss form, then a free
        /// parse with the current culture. If all three fail, the out value holds
        /// DateTime.MinValue, and that is returned.
        /// </summary>
        private static DateTime ParseDateTimeString(string value)
        {
            DateTime result;
            if (!DateTime.TryParseExact(value, "G", new CultureInfo("en-US"), DateTimeStyles.None, out result))
            {
                if (!DateTime.TryParseExact(value, "yyyyMMddHHmmss", new CultureInfo("en-US"), DateTimeStyles.None, out result))
                {
                   DateTime.TryParse(value, out result);
                }
            }

            return result;
        }

        /// <summary>
        /// Drops seconds and fractions of a second, so 14:05:59.900 becomes 14:05:00. The new value
        /// has DateTimeKind.Unspecified whatever the input's Kind was.
        /// </summary>
        private static DateTime ParseDateTimeWithoutSecoonds(DateTime value)
        {
            DateTime result = value;
            result = new DateTime(value.Year, value.Month, value.Day, value.Hour, value.Minute, 0);

            return result;
        }

        /// <summary>
        /// Builds a next-leg line from an existing entity. The layout is date, STD, STA, flight,
        /// five airports with en-route always empty, ten crew codes, fourteen empty fields, five
        /// passenger counts, and an empty custom-difference field. Eight Cb figures follow, ending
        /// with CbDestRouteId.
        /// </summary>
        public static string GetFLTNextLegDataX(IEScheduledFlightAuto flight)
        {
            StringBuilder strFlightInfo = new StringBuilder();
            strFlightInfo.AppendFormat("{0};",
                flight.Std.ToString("yyyyMMdd")); //yyyyMMdd  STDDate
            strFlightInfo.AppendFormat("{0};",
                flight.Std.ToString("HHmm")); // HHmm  STDTime
            string strSTA = "";
            // A missing STA leaves the field empty but keeps its semicolon, so later positions do
            // not shift.
            if (flight.Sta.HasValue)
            {
                strSTA = flight.Sta.Value.ToString("HHmm");
            }

            strFlightInfo.AppendFormat("{0};", strSTA); //HHmm  STATime
            strFlightInfo.AppendFormat("{0};", flight.Flt); //string  FLT
            strFlightInfo.AppendFormat("{0};", flight.Dep); //ADEP;ADEST;ALTN1 ;ALTN2 ;DALTN
            strFlightInfo.AppendFormat("{0};", flight.Dest);
            strFlightInfo.AppendFormat("{0};", flight.Alt1);
            strFlightInfo.AppendFormat("{0};", flight.Alt2);
            strFlightInfo.AppendFormat("{0};", ""); // DALTN
            strFlightInfo.AppendFormat("{0};", flight.Cmd); //PIC; COP
            strFlightInfo.AppendFormat("{0};", flight.Cop);
            strFlightInfo.AppendFormat("{0};", flight.Acm);
            strFlightInfo.AppendFormat("{0};", flight.Acm2);
            strFlightInfo.AppendFormat("{0};", flight.Ca1);
            strFlightInfo.AppendFormat("{0};", flight.Ca2);
            strFlightInfo.AppendFormat("{0};", flight.Ca3);
            strFlightInfo.AppendFormat("{0};", flight.Ca4);
            strFlightInfo.AppendFormat("{0};", flight.Ca5);
            strFlightInfo.AppendFormat("{0};", flight.Ca6);
            // The string has no separator of its own after it; the crew field already ended with
            // one, so these produce exactly fourteen empty fields.
            strFlightInfo.AppendFormat("{0}", ";;;;;;;;;;;;;;"); 
            strFlightInfo.AppendFormat("{0};", flight.Pax.ToString()); //PAX;MALE;FEMALE;CHILD;INFANT;ADULT
            strFlightInfo.AppendFormat("{0};", flight.Male.ToString());
            strFlightInfo.AppendFormat("{0};", flight.Female.ToString());
            strFlightInfo.AppendFormat("{0};", flight.Child.ToString());
            strFlightInfo.AppendFormat("{0};", flight.Infant.ToString());
            // The newer builder puts the Unknown count in this sixth passenger slot; here the slot
            // is written as an empty custom-difference field.
            strFlightInfo.AppendFormat("{0};", ""); // custom difference
            strFlightInfo.AppendFormat("{0};", flight.CbDestBfl.ToString());
            strFlightInfo.AppendFormat("{0};", flight.CbDestMin.ToString());
            strFlightInfo.AppendFormat("{0};", flight.CbDestBfuel.ToString());
            strFlightInfo.AppendFormat("{0};", flight.CbDestMinFuel.ToString());
            strFlightInfo.AppendFormat("{0};", flight.CbDestMaxFuel.ToString());
            strFlightInfo.AppendFormat("{0};", flight.CbDestActFuel.ToString());
            strFlightInfo.AppendFormat("{0};", flight.CbDestGl.ToString());
            strFlightInfo.AppendFormat("{0};", flight.CbDestRouteId); //, REGISTRATION_TYPE;REPORTING_POINT;REPORTING_POINT_CREW;REPORTING_POINT_PAX;REPORTING_POINT_OTMS
            return strFlightInfo.ToString();
        }

        /// <summary>
        /// Returns 0 for null, empty or non-numeric text, because TryParse sets the out value to 0
        /// on failure. For example, 12 gives 12 and 12a gives 0.
        /// </summary>
        private static int ParseIntString(string value)
        {
            Int32.TryParse(value, out int number);
            return number;
        }

        /// <summary>
        /// Builds the next-leg line from a legacy record, with the same layout as
        /// GetFLTNextLegDataX.
        /// </summary>
        private static string GetFLTNextLegData(LegacyScheduledFlightServiceReference.clsFlightInfoPPS flight)
        {
            StringBuilder strFlightInfo = new StringBuilder();
            // STD and STA are parsed from text, so an unparseable value prints as
            // DateTime.MinValue, giving 00010101 for the date and 0000 for the time.
            DateTime StdValue = ParseDateTimeString(flight.STD);
            strFlightInfo.AppendFormat("{0};",
                StdValue.ToString("yyyyMMdd")); //yyyyMMdd  STDDate
            strFlightInfo.AppendFormat("{0};",
                StdValue.ToString("HHmm")); // HHmm  STDTime
            DateTime StaValue = ParseDateTimeString(flight.STA);
            strFlightInfo.AppendFormat("{0};",
                StaValue.ToString("HHmm")); //HHmm  STATime

            strFlightInfo.AppendFormat("{0};", flight.FLT); //string  FLT
            strFlightInfo.AppendFormat("{0};", flight.DEP); //ADEP;ADEST;ALTN1 ;ALTN2 ;DALTN
            strFlightInfo.AppendFormat("{0};", flight.DEST);
            strFlightInfo.AppendFormat("{0};", flight.ALT1);
            strFlightInfo.AppendFormat("{0};", flight.ALT2);
            // The en-route alternate is always written empty for legacy records.
            strFlightInfo.AppendFormat("{0};", ""); // DALTN
            strFlightInfo.AppendFormat("{0};", flight.CMD); //PIC; COP
            strFlightInfo.AppendFormat("{0};", flight.COP);
            strFlightInfo.AppendFormat("{0};", flight.ACM);
            strFlightInfo.AppendFormat("{0};", flight.ACM2);
            strFlightInfo.AppendFormat("{0};", flight.CA1);
            strFlightInfo.AppendFormat("{0};", flight.CA2);
            strFlightInfo.AppendFormat("{0};", flight.CA3);
            strFlightInfo.AppendFormat("{0};", flight.CA4);
            strFlightInfo.AppendFormat("{0};", flight.CA5);
            strFlightInfo.AppendFormat("{0};", flight.CA6);
            strFlightInfo.AppendFormat("{0}", ";;;;;;;;;;;;;;");
            strFlightInfo.AppendFormat("{0};", flight.PAX.ToString()); //PAX;MALE;FEMALE;CHILD;INFANT;ADULT
            strFlightInfo.AppendFormat("{0};", flight.MALE.ToString());
            strFlightInfo.AppendFormat("{0};", flight.FEMALE.ToString());
            strFlightInfo.AppendFormat("{0};", flight.CHILD.ToString());
            strFlightInfo.AppendFormat("{0};", flight.INFANT.ToString());
            strFlightInfo.AppendFormat("{0};", ""); // custom difference
            strFlightInfo.AppendFormat("{0};", flight.CBDESTBFL.ToString());
            strFlightInfo.AppendFormat("{0};", flight.CBDESTMIN.ToString());
            strFlightInfo.AppendFormat("{0};", flight.CBDESTBFUEL.ToString());
            strFlightInfo.AppendFormat("{0};", flight.CBDESTMINFUEL.ToString());
            strFlightInfo.AppendFormat("{0};", flight.CBDESTMAXFUEL.ToString());
            strFlightInfo.AppendFormat("{0};", flight.CBDESTACTFUEL.ToString());
            strFlightInfo.AppendFormat("{0};", flight.CBDESTGL.ToString());
            strFlightInfo.AppendFormat("{0};", flight.CBRouteId); //, REGISTRATION_TYPE;REPORTING_POINT;REPORTING_POINT_CREW;REPORTING_POINT_PAX;REPORTING_POINT_OTMS
            return strFlightInfo.ToString();
        }

        #endregion
    }
}
