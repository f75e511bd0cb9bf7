/*
 * Turns flight data from two web services into FlightItem rows for a FlightListViewModel:
 * scheduled flights, and crew-briefing flights that have been registered. Each public entry point
 * opens a service from WebServiceFactoryFacade, disposes it as soon as the call returns, and
 * passes each record to a converter. The converter builds the FlightItem and its
 * LegacyFlightListItem, then the Set* mappers fill in airports, fuel, load and mass, passengers
 * and crew. Aircraft names and mass units come from a repository dictionary keyed by the logged-in
 * user's user name. Order matters: airports must be set before the legacy item is built, and the
 * legacy item must exist before the crew, passenger and scheduled load mappers write into it.
 */
using SelnoTix.Domain;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.FlightRegistrationServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.RetrieveScheduledFlightServiceReference;
using SelnoTix.Utility.ASUnits.ASMass;
using System;
using System.Collections.Generic;
using System.Linq;
using ASFltList = VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation.FLTFile;
using ASFltListReader = VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation.FLTFileReader;
using Registration = SelnoTix.Foundation.ASWebServices.FlightRegistrationServiceReference;
using Scheduled = SelnoTix.Foundation.ASWebServices.RetrieveScheduledFlightServiceReference;
using RouteOptimizationStatusCode = SelnoTix.Foundation.ASWebServices.PPSToCrewBriefingServiceReference.RouteOptimizationStatusCode;
using RouteOptimizationResultCode = SelnoTix.Foundation.ASWebServices.PPSToCrewBriefingServiceReference.RouteOptimizationResultCode;

namespace SelnoTix.FlightList
{
    /// <summary>
    /// All members are static, and the class keeps no per-call state, so calls from different view
    /// models do not affect each other. The only shared values are the timestamp format and the
    /// logger.
    /// </summary>
    public class FlightListItemHandler
    {
        /// <summary>
        /// Gives a 14-digit timestamp running from year down to seconds, so the strings sort in
        /// time order. It is used for the recalculation, download and upload times stored as
        /// strings on the items.
        /// </summary>
        private const string DATETIMEFORMAT = "yyyyMMddHHmmss";
        /// <summary>
        /// One logger shared by all static methods. It records why a list comes back empty or a
        /// single flight comes back null.
        /// </summary>
        private static readonly Utility.ASErrorHandling.ASLog Log = Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(typeof(FlightListItemHandler));

        /// <summary>
        /// Retrieves the scheduled flights using web service.
        /// </summary>
        /// <param name="parent">The parent FlightListViewModel</param>
        /// <param name="user">The user that is logged in</param>
        /// <param name="aircraftRepository">The repo with aircraft data</param>
        /// <param name="fromDateTime">From plan period</param>
        /// <param name="toDateTime">To plan period</param>
        /// <returns>List with flights</returns>
        public static List<FlightItem> GetScheduledFlights(FlightListViewModel parent, ASInterfaces.UserInterfaces.IUser user, Dictionary<string, IMAircraftRepository> aircraftRepository, DateTime fromDateTime, DateTime toDateTime)
        {            
            // The list is created before any check, so this method never returns null. On missing
            // inputs or a null service result the caller gets an empty list.
            List<FlightItem> sfs = new List<FlightItem>();
            if (parent == null || user == null || aircraftRepository == null)
            {
                Log.Debug("Error getting Scheduled flights. Flightlist will not show Scheduled flights.");
                return sfs;
            }
            // The result is declared outside the using block so it stays available after the
            // service is disposed at the end of the block.
            ScheduledFlightCollection getScheduledFligthsResult = null;
            using (IRetrieveScheduledFlightService service = WebServiceFactoryFacade.GetRetrieveScheduledFlightService())
            {
                getScheduledFligthsResult = service.GetScheduledFlights(user, fromDateTime, toDateTime);
            }
            // A null collection from the service is treated like an empty one, and the method
            // returns the empty list.
            if (getScheduledFligthsResult != null)
            {
                foreach (var sf in getScheduledFligthsResult)
                {
                    var sfi = ConvertToFlightItem(parent, aircraftRepository, user, sf);
                    // Conversion results that are null are left out, so the returned list only
                    // holds usable items.
                    if (sfi != null) sfs.Add(sfi);
                }
            }
            return sfs;
        }

        /// <summary>
        /// Retrieves the CrewBriefing flights using web service, collecting extra crewbriefing properties from same dictionary.
        /// </summary>
        /// <param name="parent">The parent FlightListViewModel</param>
        /// <param name="user">The user that is logged in</param>
        /// <param name="aircraftRepository">The repo with aircraft data</param>
        /// <param name="routeOptimizationStatusCodes">List with route optimization status codes</param>
        /// <param name="routeOptimizationResultCodes">List with route optimization result codes</param>
        /// <param name="fromDatetime">From registration period</param>
        /// <param name="toDateTime">To registration period</param>
        /// <returns>Dictionary with flights</returns>
        public static Dictionary<string, FlightItem> GetCrewBriefingFlights(FlightListViewModel parent, ASInterfaces.UserInterfaces.IUser user, Dictionary<string, IMAircraftRepository> aircraftRepository, List<RouteOptimizationStatusCode> routeOptimizationStatusCodes, List<RouteOptimizationResultCode> routeOptimizationResultCodes, DateTime fromDatetime, DateTime toDateTime)
        {
            // The service call comes before the argument checks below, so the remote request is
            // made even when the method then returns an empty dictionary.
            FlightListItem[] flights;
            using (IFlightRegistrationService service = WebServiceFactoryFacade.GetFlightRegistrationService(user))
            {
                flights = service.GetSlimRegisteredFlights(fromDatetime, toDateTime);
            }
            // Both dictionaries are keyed by GetMagicKey. Non-recalculated registrations end up in
            // the returned dictionary, and recalculated ones are kept apart so only their
            // recalculation fields are merged in later.
            Dictionary<string, FlightItem> retFlightItems = new Dictionary<string, FlightItem>();
            Dictionary<string, FlightItem> recalculatedFlightItems = new Dictionary<string, FlightItem>();
            if (parent == null || user == null || aircraftRepository == null)
            {
                Log.CriticalError("Error getting CrewBriefing flights. Flightlist will not show CrewBriefing flights.");
                return retFlightItems;
            }
            // Each slim record is converted with the lighter slim mapper. Fuel, crew and FLT
            // details come only from what the slim record carries, not from a full registered
            // flight.
            foreach (FlightListItem flight in flights)
            {
                var fli = ConvertSlimToFlightItem(parent, aircraftRepository, routeOptimizationStatusCodes, routeOptimizationResultCodes, flight, user);
                if (fli == null)
                {
                    continue;
                }
                // The key joins Ident, Adep, Dest and STD to the minute. For example, Ident "AB1",
                // Adep "XXXX", Dest "YYYY" and an STD at 14:05:37 give "AB1-XXXX-YYYY-" followed
                // by the date and "1405". Records that differ only in seconds therefore share a
                // key.
                var magicKey = GetMagicKey(fli);
                bool isRecalcued = flight.IsRecalculated;
                // The record's own flag decides the bucket. In each bucket the first record with a
                // given key wins, and later duplicates are dropped without a log entry.
                if (isRecalcued)
                {
                    if (!recalculatedFlightItems.ContainsKey(magicKey))
                        recalculatedFlightItems.Add(magicKey, fli);
                }
                else
                {
                    if (!retFlightItems.ContainsKey(magicKey))
                        retFlightItems.Add(magicKey, fli);
                }
            }

            // need to add recalcstuff to the normal item       
            foreach (var magicKey in recalculatedFlightItems.Keys)
            {
                // Only two fields are copied from the recalculated record onto the normal one. A
                // recalculated record whose key has no normal record is not returned at all.
                if (retFlightItems.ContainsKey(magicKey))
                {
                    retFlightItems[magicKey].HasFlightBeenRecalculated = recalculatedFlightItems[magicKey].HasFlightBeenRecalculated;
                    retFlightItems[magicKey].RecalcTime = recalculatedFlightItems[magicKey].RecalcTime;
                }
            }
            // Holds one item per key, built from the first normal record and updated with the
            // recalculation state of the first matching recalculated record.
            return retFlightItems;
        }

        /// <summary>
        /// Retrieves a single CrewBriefing flights using web service.
        /// </summary>
        /// <param name="ppsName">The name of the pps</param>
        /// <param name="gufi">The gufi of the flight</param>
        /// <param name="parent">The parent FlightListViewModel</param>
        /// <param name="user">The user that is logged in</param>
        /// <param name="aircraftRepository">The repo with aircraft data</param>
        /// <param name="routeOptimizationStatusCodes">List with route optimization status codes</param>
        /// <param name="routeOptimizationResultCodes">List with route optimization result codes</param>
        /// <returns>The flight or null</returns>
        public static FlightItem GetSingleCrewBriefingFlight(string ppsName, Guid gufi, FlightListViewModel parent, ASInterfaces.UserInterfaces.IUser user, Dictionary<string, IMAircraftRepository> aircraftRepository, List<RouteOptimizationStatusCode> routeOptimizationStatusCodes, List<RouteOptimizationResultCode> routeOptimizationResultCodes)
        {
            // Here the checks run before the service is opened, so missing inputs produce no
            // remote call and return null.
            if (parent == null || user == null || aircraftRepository == null)
            {
                Log.CriticalError("Basic data not available for GetSingleCrewBriefingFlight");
                return null;
            }
            RegisteredFlight registeredFlight;
            using (IFlightRegistrationService service = WebServiceFactoryFacade.GetFlightRegistrationService(user))
            {
                // The flight is looked up by its pps name and gufi. The full RegisteredFlight
                // carries more detail than the slim records used for the list.
                registeredFlight = service.GetRegisteredFlight(ppsName, gufi);
            }
            // A missing registration is logged as a warning, and null is returned instead of an
            // item.
            if (registeredFlight == null)
            {
                Log.Warning(string.Format("Error getting single CrewBriefing flight: {0}, {1}", ppsName, gufi));
                return null;
            }
            // Uses the full converter, so the single item gets FLT text, fuel list, load, mass and
            // crew details that the slim list items lack.
            var crewBriefingFlightItem = ConvertToFlightItem(parent, aircraftRepository, routeOptimizationStatusCodes, routeOptimizationResultCodes, registeredFlight, user);
            return crewBriefingFlightItem;
        }

        #region Private methods
        /// <summary>
        /// Convert a registered flight to FlightItem
        /// </summary>
        /// <param name="flight">The RegisteredFlight from service</param>
        /// <param name="parent">The FlightListViewModel</param>
        /// <returns>Returns the FlightItem</returns>
        private static FlightItem ConvertToFlightItem(FlightListViewModel parent, Dictionary<string, IMAircraftRepository> aircraftRepository, List<RouteOptimizationStatusCode> routeOptimizationStatusCodes, List<RouteOptimizationResultCode> routeOptimizationResultCodes, RegisteredFlight flight, ASInterfaces.UserInterfaces.IUser user)
        {
            // FLT text exists only when AdditionalFlightPlanInformation is present. Otherwise it
            // stays null, and every later FLT step checks IsNullOrEmpty before reading it.
            string fltString = null;
            if (flight.FlightPlan.AdditionalFlightPlanInformation != null)
            {
                fltString = flight.FlightPlan.AdditionalFlightPlanInformation.FLTAsString;
            }
            // FLT trailers, @@CRUISEPROFILETYPE
            // Example:
            // @@CRUISEPROFILETYPE;NONINDEXED
            string cruiseProfileType = "";
            // A cruise profile type sent in the route information takes priority. The FLT trailer
            // is searched only when that field is null; an empty string from the field is still
            // used as is.
            if (flight.FlightPlan.RouteInformation.CruiseProfileType != null)
            {
                cruiseProfileType = flight.FlightPlan.RouteInformation.CruiseProfileType;
            }
            else
            {
                // This search uses the tag without the leading "@@", unlike the three tag searches
                // below.
                if (!string.IsNullOrEmpty(fltString) && fltString.Contains("CRUISEPROFILETYPE;"))
                {
                    // Adds 18, the length of "CRUISEPROFILETYPE;", to jump past the tag. The tag
                    // is only read when the FLT text contains it.
                    int startindex = fltString.IndexOf("CRUISEPROFILETYPE;") + 18;
                    // The value runs from just after the tag to the next carriage return, and Trim
                    // removes surrounding spaces. A trailer line "...;NONINDEXED  \r" gives
                    // "NONINDEXED".
                    int endindex = fltString.IndexOf("\r", startindex);
                    cruiseProfileType = fltString.Substring(startindex, (endindex - startindex)).Trim();
                }
            }           
            // These defaults stay in place when there is no FLT text: no cargo offload and a last
            // cargo value of zero.
            bool allowCargoOffLoad = false;
            double lastCargoValue = 0;
            if (!string.IsNullOrEmpty(fltString))
            {
                // The legacy FLT reader parses the whole text, which supplies the cargo offload
                // flag and the last cargo value as text.
                ASFltListReader fltFileReader = new ASFltListReader();
                ASFltList fltFile = fltFileReader.GetFLTFileFromString(fltString);
                allowCargoOffLoad = fltFile.AllowCargoOffLoad;
                if (!string.IsNullOrEmpty(fltFile.LastCargoValue))
                {
                    // A comma is turned into a dot before parsing, so "1234,5" is read as 1234.5.
                    // The value is later wrapped as pounds in the initializer.
                    var TempValue = fltFile.LastCargoValue.Replace(",", ".");
                    Utility.TalnoRex.PPSNumbers.TryParsePPSDouble(TempValue, out lastCargoValue);
                }
            }
            #region Urf id
            var urfmilid = "";
            if (!string.IsNullOrEmpty(fltString) && fltString.Contains("@@COMFLIGHTNO;"))
            {
                // 14 is the length of "@@COMFLIGHTNO;". The value after it is taken up to the next
                // carriage return, trimmed, and ends up in CommercialFlightNumber.
                int startindex = fltString.IndexOf("@@COMFLIGHTNO;") + 14;
                int endindex = fltString.IndexOf("\r", startindex);
                urfmilid = fltString.Substring(startindex, (endindex - startindex)).Trim();
            }
            var urfmilregex = "";
            if (!string.IsNullOrEmpty(fltString) && fltString.Contains("@@URFMILID;"))
            {
                // 11 is the length of "@@URFMILID;". Despite the local variable's name, this value
                // is assigned to URFMilitaryId.
                int startindex = fltString.IndexOf("@@URFMILID;") + 11;
                int endindex = fltString.IndexOf("\r", startindex);
                urfmilregex = fltString.Substring(startindex, (endindex - startindex)).Trim();
            }
            var urfid = "";
            if (!string.IsNullOrEmpty(fltString) && fltString.Contains("@@URFID;"))
            {
                // 8 is the length of "@@URFID;". When the tag is absent, URFId stays an empty
                // string, not null.
                int startindex = fltString.IndexOf("@@URFID;") + 8;
                int endindex = fltString.IndexOf("\r", startindex);
                urfid = fltString.Substring(startindex, (endindex - startindex)).Trim();
            }
            #endregion
            // Ident comes from the service's commercial flight number, while
            // CommercialFlightNumber holds only the FLT trailer value, which may be empty.
            // Departure and destination come from FlightIdentification, and the alternates are
            // filled in later by SetAirports. LastCargoValue is always created in pounds.
            FlightItem fi = new FlightItem(parent, flight.FlightPlan.FlightIdentification.Gufi)
            {
                Ident = flight.FlightPlan.FlightIdentification.CommercialFlightNumber,
                CommercialFlightNumber = urfmilid,
                URFMilitaryId = urfmilregex,
                URFId = urfid,
                ATCId = flight.FlightPlan.FlightIdentification.IcaoFlightNumber,
                Source = Strings.FlightListView_TypeFilter_TypeName_CrewBriefing,
                PPSName = GetPpsNameWithUserName(user),
                User = user,
                STD = flight.FlightPlan.FlightIdentification.ScheduledTimeOfDeparture,
                Adep = flight.FlightPlan.FlightIdentification.DepartureAirport.ICAOCode,
                Dest = flight.FlightPlan.FlightIdentification.ArrivalAirport.ICAOCode,
                ATCRoute = flight.FlightPlan.RouteInformation.RouteDescription,
                RouteKey = flight.FlightPlan.RouteInformation.ASRouteKey,
                RouteName = flight.FlightPlan.RouteInformation.RouteId,
                FlightLevel = flight.FlightPlan.RouteInformation.InitialFlightLevel.ToString(),
                RouteRemarks = flight.FlightPlan.RouteInformation.RouteRemarks,
                AcftCruiseProfileName = GetAcftCruiseProfileName(user, flight.FlightPlan.AircraftInformation.AircraftRegistration, flight.FlightPlan.RouteInformation.CruiseProfileId, aircraftRepository, cruiseProfileType),
                ACFT = flight.FlightPlan.AircraftInformation.AircraftRegistration,
                MassUnit = GetMassUnitFromAircraft(user, flight.FlightPlan.AircraftInformation.AircraftRegistration, aircraftRepository),
                AcftConfigurationName = GetAcftConfigurationName(user, flight.FlightPlan.AircraftInformation.AircraftRegistration, flight.FlightPlan.AircraftInformation.AircraftConfigurationId, aircraftRepository),
                AutoMan = AutomaticProcessingToString(flight.FlightPlan.ScheduleFlightInformation.AutomaticProcessing),
                HasFlightBeenRecalculated = flight.FlightPlan.RecalculationInformation.IsRecalculated,
                RecalcTime = flight.FlightPlan.RecalculationInformation.RecalculationTime.ToString(DATETIMEFORMAT),
                AllowCargoOffload = allowCargoOffLoad,
                LastCargoValue = ASMass.Create(lastCargoValue, new Pound()),
            };
            // Crew-briefing log fields default to empty strings when the plan has no
            // CrewBriefingInformation. The legacy item then gets empty values instead of nulls.
            string cbDowloadedTime = String.Empty;
            string cbUploadTime = String.Empty;
            string cbLogId = String.Empty;
            string cbDownloadedBy = String.Empty;
            if (flight.FlightPlan.CrewBriefingInformation != null)
            {
                cbDowloadedTime = flight.FlightPlan.CrewBriefingInformation.DownloadTime.ToString(DATETIMEFORMAT);
                cbUploadTime = flight.FlightPlan.CrewBriefingInformation.UploadTime.ToString(DATETIMEFORMAT);
                cbLogId = flight.FlightPlan.CrewBriefingInformation.FlightLogId;
                cbDownloadedBy = flight.FlightPlan.CrewBriefingInformation.DownloadedBy;
            }
            // Must run before FlightToLegacyItem, which copies ALT1, ALT2 and DALT from the
            // FlightItem into the legacy constructor.
            SetAirports(fi, flight);
            // The legacy item carries the raw FLT text and the crew-briefing log fields. It must
            // be assigned before SetCrew, which returns early while LegacyItem is null.
            fi.LegacyItem = FlightToLegacyItem(fi, fltString, cbLogId, cbDownloadedBy, cbDowloadedTime, cbUploadTime);            
            // Fuel, load and mass only write FlightItem properties, so their order relative to the
            // legacy item does not matter.
            SetFuel(fi, flight);
            SetLoadAndMass(fi, flight);
            // This reads PassengerInformation through AdditionalFlightPlanInformation only when
            // that object is present, since it may be null, as the FLT step above allows.
            SetPax(fi, flight);
            // Crew codes are written into the legacy item created above.
            SetCrew(fi, flight);            
            // The log id is stored both on the legacy item and here on the FlightItem, and the
            // crew briefing id only here. Both are set only when the plan has crew-briefing data.
            if (flight.FlightPlan.CrewBriefingInformation != null)
            {
                fi.FlightLogId = flight.FlightPlan.CrewBriefingInformation.FlightLogId;
                fi.CrewBriefingId = flight.FlightPlan.CrewBriefingInformation.Id;
            }
            // Status and result stay unset when the current account has no route optimization
            // license. When licensed, each id is matched against the supplied code lists, giving
            // null when a list is null or holds no match.
            if (IsRouteOptimizationAvailable(user))
            {
                fi.RouteOptimizationStatus = GetRouteOptimizationStatusFromId(routeOptimizationStatusCodes, flight.FlightPlan.RouteInformation.RouteOptimization.StatusId);
                fi.RouteOptimizationResult = GetRouteOptimizationResultFromId(routeOptimizationResultCodes, flight.FlightPlan.RouteInformation.RouteOptimization.ResultId);
            }
            return fi;
        }

        #region Convert Slim to Item
        /// <summary>
        /// Convert a slim flight to FlightItem
        /// </summary>
        /// <param name="flight">The FlightListItem from service</param>
        /// <param name="parent">The FlightListViewModel</param>
        /// <returns>Returns the FlightItem</returns>
        private static FlightItem ConvertSlimToFlightItem(FlightListViewModel parent, Dictionary<string, IMAircraftRepository> aircraftRepository, List<RouteOptimizationStatusCode> routeOptimizationStatusCodes, List<RouteOptimizationResultCode> routeOptimizationResultCodes, FlightListItem flight, ASInterfaces.UserInterfaces.IUser user)
        {
            // The legacy item is built straight from slim fields, with an empty divert alternate
            // and no FLT text. The commander and co-pilot codes are copied from the record instead
            // of coming from a crew list.
            LegacyFlightListItem lfli = new LegacyFlightListItem(flight.AircraftRegistration, flight.ScheduledTimeOfDeparture, flight.Departure, flight.Destination, flight.Alternate1, flight.Alternate2, "", flight.ATCRoute, flight.InitialFlightLevel);
            lfli.CMD = flight.CMD;
            lfli.COP = flight.COP;
            lfli.CBLogDownloadedTime = flight.DownloadTime.ToString(DATETIMEFORMAT);
            lfli.CBLogUploadTime = flight.UploadTime.ToString(DATETIMEFORMAT);
            lfli.CBLogDownloadedBy = flight.DownloadedBy;
            // The slim record's commercial number fills both Ident and CommercialFlightNumber.
            // Fuel totals use the record's own fuel unit, while the fuel policy value is always
            // read as pounds. Recalculation state is not set here; GetCrewBriefingFlights merges
            // it in afterwards.
            FlightItem fi = new FlightItem(parent, flight.Gufi)
            {
                Ident = flight.CommercialFlightNumber,
                CommercialFlightNumber = flight.CommercialFlightNumber,
                ATCId = flight.IcaoFlightNumber,
                Source = Strings.FlightListView_TypeFilter_TypeName_CrewBriefing,
                PPSName = GetPpsNameWithUserName(user),
                User = user, 
                STD = flight.ScheduledTimeOfDeparture,
                Adep = flight.Departure,
                Dest = flight.Destination,
                ALT1 = flight.Alternate1,
                ALT2 = flight.Alternate2,
                ATCRoute = flight.ATCRoute,
                RouteName = flight.RouteName, 
                ACFT = flight.AircraftRegistration,
                AutoMan = AutomaticProcessingToString(flight.AutomaticProcessing),
                LegacyItem = lfli,
                FuelPolicyType = getFuelPolicyType(flight.FuelPolicyCode),
                FuelPolicyValue = getFuelPolicyValue(flight.FuelPolicyValue, new Pound()), 
                ActualFuel = ToMass(flight.FuelUnit, flight.FuelTotal),
                CompanyFuel = ToMass(flight.FuelUnit, flight.CompanyFuelTotal), 
                TotalPax = flight.PassengerTotal,
                FlightLevel = flight.InitialFlightLevel.ToString(), 
                AcftConfigurationName = GetAcftConfigurationName(user, flight.AircraftRegistration, flight.AircraftConfigurationId, aircraftRepository), 
                AcftCruiseProfileName = GetAcftCruiseProfileName(user, flight.AircraftRegistration, flight.CruiseProfileId, aircraftRepository, flight.CruiseProfileType), 
                URFId = flight.URFId, 
                URFMilitaryId = flight.URFMilitaryId, 
                CrewBriefingId = flight.CrewBriefingId,
                MassUnit = GetMassUnitFromAircraft(user, flight.AircraftRegistration, aircraftRepository)
            };
            return fi;
        }        
        #endregion

        /// <summary>
        /// Convert a flight to FlightItem
        /// </summary>
        /// <param name="flight">The Flight from service</param>
        /// <param name="parent">The FlightListViewModel</param>
        /// <returns>Returns the FlightItem</returns>
        private static FlightItem ConvertToFlightItem(FlightListViewModel parent, Dictionary<string, IMAircraftRepository> aircraftRepository, ASInterfaces.UserInterfaces.IUser user, ScheduledFlight flight)
        {
            // Departure and destination are not set here; SetAirports supplies them. Fuel fields
            // are set to empty masses with an Unknown policy, because scheduled flights carry no
            // fuel data in this mapping. A missing or empty MilID or RefID becomes an empty
            // string.
            FlightItem fi = new FlightItem(parent, flight.Gufi)
            {
                STD = flight.ScheduledTimeOfDeparture,
                STA = flight.ScheduledTimeOfArrival,
                Ident = flight.CommercialFlightNumber,
                CommercialFlightNumber = "", 
                ATCId = flight.IcaoFlightNumber, 
                ACFT = flight.AircraftRegistration,
                FuelPolicyType = FuelLoadPolicyType.Unknown,
                ActualFuel = ASMass.Create(),
                FuelPolicyValue = ASMass.Create(), 
                CompanyFuel = ASMass.Create(),
                MassUnit = GetMassUnitFromAircraft(user, flight.AircraftRegistration, aircraftRepository),
                Source = Strings.FlightListView_TypeFilter_TypeName_ScheduledFlights,
                PPSName = GetPpsNameWithUserName(user),
                User = user,
                AutoMan = AutomaticProcessingToString(flight.AutomaticProcessing),
                URFMilitaryId = string.IsNullOrEmpty(flight.CustomReferences?.MilID) ? string.Empty : flight.CustomReferences?.MilID,
                URFId = string.IsNullOrEmpty(flight.CustomReferences?.RefID) ? string.Empty : flight.CustomReferences?.RefID,
            };
            // Sets Adep, Dest and the alternates, which FlightToLegacyItem then reads. The legacy
            // item gets empty FLT and crew-briefing fields, plus the schedule id, external id,
            // type-of-flight letter and pass-through list.
            SetAirports(fi, flight);
            fi.LegacyItem = FlightToLegacyItem(fi, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, flight.ScheduledFlightId, flight.ExternalFlightId, SetTypeOfFlight(flight), SetPassThroughDataList(flight));
            // These three mappers write into LegacyItem, so they must follow the assignment above.
            SetLoadAndMass(fi, flight);
            SetCrew(fi, flight);
            SetPax(fi, flight);
            return fi;
        }

        #region Mapper methods

        #region Fuel
        /// <summary>
        /// Parses the policy code, reads the policy value as pounds and the fuel total in the
        /// plan's fuel unit. It then scans the fuel list, where later entries of the same type
        /// overwrite earlier ones.
        /// </summary>
        private static void SetFuel(FlightItem flightItem, RegisteredFlight flight)
        {
            FuelLoadPolicyType fuelPolicyType = getFuelPolicyType(flight.FlightPlan.FuelInformation.FuelPolicy.Code);           
            Registration.FuelUnit fuelUnit = flight.FlightPlan.FuelInformation.FuelUnit;
            double fuelValue = flight.FlightPlan.FuelInformation.FuelTotal;            
            flightItem.FuelPolicyType = fuelPolicyType;
            flightItem.FuelPolicyValue = getFuelPolicyValue(flight.FlightPlan.FuelInformation.FuelPolicy.Value, new Pound());
            flightItem.ActualFuel = ToMass(fuelUnit, fuelValue);
            foreach (var fuel in flight.FlightPlan.FuelInformation.FuelList)
            {
                switch (fuel.Type)
                {                    
                    case Registration.FuelType.Alternate:
                        // Only under a TakeOffWeight policy does an Alternate fuel entry replace
                        // the policy value, and then it keeps that entry's own unit instead of
                        // pounds.
                        if (fuelPolicyType.Equals(FuelLoadPolicyType.TakeOffWeight))
                        {
                            flightItem.FuelPolicyValue = ToMass(fuel.Unit, fuel.EstimatedWeight);
                        }
                        break;
                    case Registration.FuelType.CompanyDefault:
                        // CompanyFuel is set only when a CompanyDefault entry exists; otherwise
                        // this method leaves it untouched.
                        flightItem.CompanyFuel = ToMass(fuel.Unit, fuel.EstimatedWeight);
                        break;
                }
            }
        }

        /// <summary>
        /// Maps a numeric code to a policy type, so "5" gives TakeOffWeight. Codes 2 and 6 both
        /// give AlternateTimePlus. Non-numeric text, null and codes outside 0 to 7 give Unknown.
        /// </summary>
        public static FuelLoadPolicyType getFuelPolicyType(string fuelPolicyCode)
        {
            FuelLoadPolicyType retVal = FuelLoadPolicyType.Unknown;
            int x;
            if (int.TryParse(fuelPolicyCode, out x))
            {
                switch (x)
                {
                    case 0:
                        retVal = FuelLoadPolicyType.Unknown;
                        break;
                    case 1:
                        retVal = FuelLoadPolicyType.FlightTimePlus;
                        break;
                    case 2:
                        retVal = FuelLoadPolicyType.AlternateTimePlus;
                        break;
                    case 3:
                        retVal = FuelLoadPolicyType.TotalFuel;
                        break;
                    case 4:
                        retVal = FuelLoadPolicyType.RampWeight;
                        break;
                    case 5:
                        retVal = FuelLoadPolicyType.TakeOffWeight;
                        break;
                    case 6:
                        retVal = FuelLoadPolicyType.AlternateTimePlus;
                        break;
                    case 7:
                        retVal = FuelLoadPolicyType.Manual;
                        break;
                    default:
                        retVal = FuelLoadPolicyType.Unknown;
                        break;
                }
            }
            return retVal;
        }


        /// <summary>
        /// Returns zero in the given unit unless the text parses. When the parsed value is zero and
        /// an alternate text is supplied, the alternate is tried: "0" with alternate "2500" gives
        /// 2500 in that unit.
        /// </summary>
        public static ASMass getFuelPolicyValue(string fuelPolicyValue, IMassUnit unit, string alternateFuelValue = "")
        {
            ASMass returnValue = ASMass.Create(0, unit);
            double xy;
            if (Utility.TalnoRex.PPSNumbers.TryParsePPSDouble(fuelPolicyValue, out xy))
            {
                returnValue = ASMass.Create(xy, unit);
            }
            // if its zero then try alternate values, just in case
            if (xy == 0 && !string.IsNullOrEmpty(alternateFuelValue))
            {
                if (Utility.TalnoRex.PPSNumbers.TryParsePPSDouble(alternateFuelValue, out xy))
                {
                    returnValue = ASMass.Create(xy, unit);
                }
            }
            return returnValue;
        }
        #endregion

        /// <summary>
        /// Set Airports
        /// </summary>
        /// <param name="flightItem">The FlightItem</param>
        /// <param name="flight">The Service Reference: RetrieveScheduledFlightServiceReference.ScheduledFlight</param>
        private static void SetAirports(FlightItem flightItem, ScheduledFlight flight)
        {
            // Every recognised type overwrites its field, so a later entry of the same type wins.
            // Unrecognised types are ignored.
            foreach (var airport in flight.Airports)
            {
                switch (airport.Type)
                {
                    case Scheduled.AirportType.DepartureAirport:
                        flightItem.Adep = airport.Icao;
                        break;
                    case Scheduled.AirportType.ArrivalAirport:
                        flightItem.Dest = airport.Icao;
                        break;
                    case Scheduled.AirportType.Alternate1:
                        flightItem.ALT1 = airport.Icao;
                        break;
                    case Scheduled.AirportType.Alternate2:
                        flightItem.ALT2 = airport.Icao;
                        break;
                    case Scheduled.AirportType.DivertAlternate:
                        flightItem.DALT = airport.Icao;
                        break;
                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// Set Airports
        /// </summary>
        /// <param name="flightItem">The FlightItem</param>
        /// <param name="flight">The Service Reference: FlightRegistrationServiceReference.RegisteredFlight</param>
        private static void SetAirports(FlightItem flightItem, RegisteredFlight flight)
        {
            // Only the alternates and the divert alternate are mapped here, because departure and
            // arrival for registered flights come from FlightIdentification in the converter.
            foreach (var airport in flight.FlightPlan.Airports)
            {
                switch (airport.Type)
                {
                    case Registration.AirportType.Alternate1:
                        flightItem.ALT1 = airport.ICAOCode;
                        break;
                    case Registration.AirportType.Alternate2:
                        flightItem.ALT2 = airport.ICAOCode;
                        break;
                    case Registration.AirportType.DivertAlternate:
                        flightItem.DALT = airport.ICAOCode;
                        break;
                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// Maps the fuel unit to a mass type, with TKg stored as tonnes. Any value not listed is
        /// treated as pounds.
        /// </summary>
        private static ASMass ToMass(Registration.FuelUnit unit, double value)
        {
            switch (unit)
            {
                case Registration.FuelUnit.Lb:
                    return ASMass.Create<Pound>(value);
                case Registration.FuelUnit.Kg:
                    return ASMass.Create<Kilogram>(value);
                case Registration.FuelUnit.TKg:
                    return ASMass.Create<Tonne>(value);
            }
            return ASMass.Create<Pound>(value);
        }
        /// <summary>
        /// Same mapping for plan masses. An unlisted unit falls back to pounds, so the number is
        /// kept but its unit is assumed.
        /// </summary>
        private static ASMass ToMass(Registration.MassUnit unit, double value)
        {
            switch (unit)
            {
                case Registration.MassUnit.Lb:
                    return ASMass.Create<Pound>(value);
                case Registration.MassUnit.Kg:
                    return ASMass.Create<Kilogram>(value);
                case Registration.MassUnit.TKg:
                    return ASMass.Create<Tonne>(value);
            }
            return ASMass.Create<Pound>(value);
        }
        /// <summary>
        /// Load units have no tonne case here, so anything other than Lb and Kg is read as pounds.
        /// </summary>
        private static ASMass ToMass(Registration.LoadUnit unit, double value)
        {
            switch (unit)
            {
                case Registration.LoadUnit.Lb:
                    return ASMass.Create<Pound>(value);
                case Registration.LoadUnit.Kg:
                    return ASMass.Create<Kilogram>(value);                
            }
            return ASMass.Create<Pound>(value);
        }

        #region Load & Mass
        /// <summary>
        /// Starts with the cargo label as a fallback. Each Cargo or Payload load then overwrites
        /// both the label and TotalLoad, so the last such entry in the list decides them.
        /// </summary>
        private static void SetLoadAndMass(FlightItem flightItem, RegisteredFlight flight)
        {            
            flightItem.LoadTypeName = string.Format("{0}: ", Strings.FlightListView_LoadTypeName_Cargo); // Fallback
            // Records whether any Cargo load was seen, so a later zero-fuel weight does not
            // replace the cargo label with the payload label.
            bool cargoAlreadySet = false;     
            // Loads              
            foreach (var load in flight.FlightPlan.LoadList)
            {
                switch (load.Type)
                {
                    case Registration.LoadType.Cargo:
                        cargoAlreadySet = true;
                        flightItem.LoadTypeName = string.Format("{0}: ", Strings.FlightListView_LoadTypeName_Cargo);
                        flightItem.TotalLoad = ToMass(load.Unit, load.Value);
                        break;
                    case Registration.LoadType.Payload:
                        flightItem.LoadTypeName = string.Format("{0}: ", Strings.FlightListView_LoadTypeName_Payload);
                        flightItem.TotalLoad = ToMass(load.Unit, load.Value);                        
                        break;
                }
            }
            // Masses
            foreach (var mass in flight.FlightPlan.MassList)
            {
                switch (mass.Type)
                {
                    case Registration.MassType.ActualZeroFuelWeight:
                        // Zero or negative zero-fuel weights are skipped. For example, a plan with
                        // only a Payload load and a weight of 40000 shows the payload label, while
                        // one with a Cargo load keeps the cargo label.
                        if (mass.Value > 0)
                        {
                            if (cargoAlreadySet.Equals(false))
                            {
                                flightItem.LoadTypeName = string.Format("{0}: ", Strings.FlightListView_LoadTypeName_Payload);
                            }                            
                            flightItem.ZeroFuelMass = ToMass(mass.Unit, mass.Value);
                        }                        
                        break;
                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// Each known type writes its count into the matching legacy field. The total adds up every
        /// entry, including unknown types: Man 50, Woman 40 and Child 5 give 95. A repeated type
        /// overwrites its legacy field but is counted twice in the total.
        /// </summary>
        private static void SetPax(FlightItem flightItem, ScheduledFlight flight)
        {
            int paxCount = 0;
            foreach (var pax in flight.Passenger)
            {
                switch (pax.Type)
                {                    
                    case PaxType.Man:
                        flightItem.LegacyItem.PaxMale = pax.Quantity;
                        break;
                    case PaxType.Woman:
                        flightItem.LegacyItem.PaxFemale = pax.Quantity;
                        break;
                    case PaxType.Child:
                        flightItem.LegacyItem.PaxChildren = pax.Quantity;
                        break;
                    case PaxType.Infant:
                        flightItem.LegacyItem.PaxInFant = pax.Quantity;
                        break;
                    case PaxType.Adult:
                        flightItem.LegacyItem.PaxAdult = pax.Quantity;
                        break;
                    default:
                        break;
                }
                paxCount += pax.Quantity;
            }
            flightItem.TotalPax = paxCount;
        }

        /// <summary>
        /// Only the total is mapped for registered flights. TotalPax is left unchanged when the
        /// plan has no additional information.
        /// </summary>
        private static void SetPax(FlightItem flightItem, RegisteredFlight flight)
        {
            if (flight.FlightPlan.AdditionalFlightPlanInformation != null)
                flightItem.TotalPax = flight.FlightPlan.AdditionalFlightPlanInformation.PassengerInformation.PassengerTotal;
        }

        /// <summary>
        /// Crew types match case-sensitively. "PIC" and "CMD" share the commander slot, "FO" and
        /// "COP" share the co-pilot slot, a later entry overwrites an earlier one, and unknown
        /// types are ignored.
        /// </summary>
        private static void SetCrew(FlightItem flightItem, ScheduledFlight flight)
        {
            foreach (var crew in flight.Crew)
            {
                switch (crew.Type)
                {
                    case "PIC":
                    case "CMD":
                        flightItem.LegacyItem.CMD = crew.Code;
                        break;
                    case "FO":
                    case "COP":
                        flightItem.LegacyItem.COP = crew.Code;
                        break;
                    case "CA1":
                        flightItem.LegacyItem.CA1 = crew.Code;
                        break;
                    case "CA2":
                        flightItem.LegacyItem.CA2 = crew.Code;
                        break;
                    case "CA3":
                        flightItem.LegacyItem.CA3 = crew.Code;
                        break;
                    case "CA4":
                        flightItem.LegacyItem.CA4 = crew.Code;
                        break;
                    case "CA5":
                        flightItem.LegacyItem.CA5 = crew.Code;
                        break;
                    case "ACM":
                        flightItem.LegacyItem.ACM = crew.Code;
                        break;
                    case "ACM2":
                        flightItem.LegacyItem.ACM2 = crew.Code;
                        break;
                    default:
                        break;
                }
            }
        }
        /// <summary>
        /// Scheduled mass units have only Lb and Kg cases; any other value falls back to pounds.
        /// </summary>
        private static ASMass ToMass(Scheduled.MassUnit unit, double value)
        {
            switch (unit)
            {
                case Scheduled.MassUnit.Lb:
                    return ASMass.Create<Pound>(value);
                case Scheduled.MassUnit.Kg:
                    return ASMass.Create<Kilogram>(value);               
            }
            return ASMass.Create<Pound>(value);
        }
        /// <summary>
        /// Same fallback rule for scheduled load units: only Kg is kept, and everything else is
        /// treated as pounds.
        /// </summary>
        private static ASMass ToMass(Scheduled.LoadUnit unit, double value)
        {
            switch (unit)
            {
                case Scheduled.LoadUnit.Lb:
                    return ASMass.Create<Pound>(value);
                case Scheduled.LoadUnit.Kg:
                    return ASMass.Create<Kilogram>(value);
            }
            return ASMass.Create<Pound>(value);
        }
        /// <summary>
        /// Converts to pounds and turns the mass into text. Both comma and dot are replaced with
        /// the current culture's decimal separator, and the text is parsed with that culture. Under
        /// a comma culture "1234.5" becomes "1234,5" and parses to 1234.5. Text that still fails to
        /// parse gives 0.
        /// </summary>
        private static double ParseASMassToDouble(ASMass value)
        {
            double res = 0.0;
            double fRes;
            string testString = value.In<Pound>().ToString();
            testString = testString.Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator);
            testString = testString.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator);
            if (double.TryParse(testString, out fRes))
            {
                res = fRes;
            }
            return res;
        }

        /// <summary>
        /// Maps the ATC flight type to one letter, such as Military to "M". A null flight or null
        /// info, Unknown, or a value not listed gives an empty string.
        /// </summary>
        private static string SetTypeOfFlight(ScheduledFlight flight)
        {
            string returnString = "";            
            if (flight?.AdditionalFlightPlanInfo?.AirTrafficControlTypeOfFlight != null)
            {
                switch (flight.AdditionalFlightPlanInfo.AirTrafficControlTypeOfFlight)
                {
                    case ATCFlightType.Unknown:
                        break;
                    case ATCFlightType.Scheduled:
                        returnString = "S";
                        break;
                    case ATCFlightType.NonScheduled:
                        returnString = "N";
                        break;
                    case ATCFlightType.General:
                        returnString = "G";
                        break;
                    case ATCFlightType.Military:
                        returnString = "M";
                        break;
                    case ATCFlightType.Other:
                        returnString = "X";
                        break;
                }
            }
            return returnString;
        }
        /// <summary>
        /// Returns null, not an empty list, when there are no pass-through entries. Entries with an
        /// empty name or a null value are skipped, and the rest become "Name;Value" strings, so a
        /// list can still come back empty.
        /// </summary>
        private static List<string> SetPassThroughDataList(ScheduledFlight flight)
        {
            List<string> returnList = null;
            if (flight.PassThrough != null && flight.PassThrough.Any())
            {
                returnList = new List<string>();
                foreach (var passThrough in flight.PassThrough)
                {
                    if (!string.IsNullOrEmpty(passThrough.Name) && passThrough.Value != null)
                    {
                        returnList.Add(string.Format("{0};{1}", passThrough.Name, passThrough.Value));
                    }
                }
            }
            return returnList;
        }
        /// <summary>
        /// LoadType "1" and a zero pound zero-fuel mass are the defaults for flights without mass
        /// data.
        /// </summary>
        private static void SetLoadAndMass(FlightItem flightItem, ScheduledFlight flight)
        {
            flightItem.LegacyItem.LoadType = "1";
            // Fallback values
            flightItem.ZeroFuelMass = ASMass.Create<Pound>(0);
            // Cargo / Luggage  
            if (flight.AircraftLoad != null && flight.AircraftLoad.Any())
            {
                foreach (var load in flight.AircraftLoad)
                {
                    switch (load.Type)
                    {
                        case Scheduled.LoadType.Cargo:
                            // The legacy luggage total is stored as a plain number of pounds,
                            // while TotalLoad keeps the load's own unit.
                            flightItem.LegacyItem.TotalLuggage = ParseASMassToDouble(ToMass(load.Unit, load.Value));
                            flightItem.LoadTypeName = string.Format("{0}: ", Strings.FlightListView_LoadTypeName_Cargo);
                            flightItem.TotalLoad = ToMass(load.Unit, load.Value);
                            break;
                    }
                }
            }
            // Mass
            if (flight.AircraftMass != null && flight.AircraftMass.Any())
            {
                foreach (var mass in flight.AircraftMass)
                {
                    switch (mass.Type)
                    {
                        case Scheduled.MassType.ActualZeroFuelWeight:
                            // All masses are handled after all loads, so an actual zero-fuel
                            // weight always switches the legacy item to LoadType "3" and clears
                            // the luggage, whatever order the lists have. Unlike the
                            // registered-flight mapper, a zero value is still applied.
                            flightItem.LegacyItem.LoadType = "3";
                            flightItem.LegacyItem.TotalLuggage = 0;
                            flightItem.LegacyItem.ZeroFuelMass = ParseASMassToDouble(ToMass(mass.Unit, mass.Value));
                            flightItem.ZeroFuelMass = ToMass(mass.Unit, mass.Value);
                            break;
                    }
                }
            }            
        }

        /// <summary>
        /// Returns without changes when there is no item or no legacy item. Otherwise it uses the
        /// same code-to-slot mapping as the scheduled version, read from the plan's crew list.
        /// </summary>
        private static void SetCrew(FlightItem flightItem, RegisteredFlight flight)
        {
            if (flightItem == null || flightItem.LegacyItem == null) return;
            foreach (var crew in flight.FlightPlan.CrewInformation.CrewList)
            {
                switch (crew.Type)
                {
                    case "PIC":
                    case "CMD":
                        flightItem.LegacyItem.CMD = crew.Code;
                        break;
                    case "FO":
                    case "COP":
                        flightItem.LegacyItem.COP = crew.Code;
                        break;
                    case "CA1":
                        flightItem.LegacyItem.CA1 = crew.Code;
                        break;
                    case "CA2":
                        flightItem.LegacyItem.CA2 = crew.Code;
                        break;
                    case "CA3":
                        flightItem.LegacyItem.CA3 = crew.Code;
                        break;
                    case "CA4":
                        flightItem.LegacyItem.CA4 = crew.Code;
                        break;
                    case "CA5":
                        flightItem.LegacyItem.CA5 = crew.Code;
                        break;
                    case "ACM":
                        flightItem.LegacyItem.ACM = crew.Code;
                        break;
                    case "ACM2":
                        flightItem.LegacyItem.ACM2 = crew.Code;
                        break;
                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// Retrieves the weight unit of an aircraft
        /// </summary>
        /// <param name="user">The user</param>
        /// <param name="aircraftId">The aircraft to look up</param>
        /// <param name="aircraftRepository">The repo with aircrafts</param>
        /// <returns>The IMassUnit or null</returns>
        private static IMassUnit GetMassUnitFromAircraft(ASInterfaces.UserInterfaces.IUser user, string aircraftId, Dictionary<string, IMAircraftRepository> aircraftRepository)
        {
            // Returns null for an empty registration or a missing user. The repository dictionary
            // itself must not be null; the public entry points check this before converting.
            if (string.IsNullOrEmpty(aircraftId) || user == null)
                return null;
            IEAircraft aircraft = null;
            var userName = user.UserName.UserName;
            // Repositories are keyed by user name, so a user without an entry, or an unknown
            // registration, also gives a null unit.
            if (aircraftRepository.ContainsKey(userName))
                aircraft = aircraftRepository[userName].GetAircraft(aircraftId);            
            if (aircraft == null)
                return null;
            return aircraft.Type.WeightUnit;
        }
        /// <summary>
        /// Formats "account (user)", for example account "Ops" and user "user1" give "Ops (user1)".
        /// A null user or account would throw here.
        /// </summary>
        private static string GetPpsNameWithUserName(ASInterfaces.UserInterfaces.IUser user)
        {
            return string.Format("{0} ({1})", user.CurrentAccount.Name, user.UserName.UserName);
        }
        #endregion

        /// <summary>
        /// Convert automatic processing to string
        /// </summary>
        /// <param name="automaticProcessing">The bool</param>
        /// <returns>Returns AUTO or MAN for automatic processing or not</returns>
        private static string AutomaticProcessingToString(bool automaticProcessing)
        {
            // Gives "AUTO" for true and "MAN" for false, the two values shown in the AutoMan
            // column.
            return automaticProcessing ? "AUTO" : "MAN";
        }
             
        /// <summary>
        /// Checks if route optimization is available
        /// </summary>
        /// <param name="user">The user to check for</param>
        /// <returns>true or false if available</returns>
        private static bool IsRouteOptimizationAvailable(ASInterfaces.UserInterfaces.IUser user)
        {
            // The license check is per current account. Both converters that read route
            // optimization codes call this first.
            return Domain.RouteOptimization.Mediator.MRouteOptimizationManager.Instance.IsLicensed(user.CurrentAccount);
        }

        /// <summary>
        /// Retrievs the magic key for a flightitem
        /// </summary>
        /// <param name="flightItem">The flightItem</param>
        /// <returns>Returns the magic key used for lookup</returns>
        private static string GetMagicKey(FlightItem flightItem)
        {
            // The time is formatted to the minute, so seconds are ignored when matching normal and
            // recalculated registrations.
            return string.Format("{0}-{1}-{2}-{3:yyyyMMddHHmm}", flightItem.Ident, flightItem.Adep, flightItem.Dest, flightItem.STD);
        }

        /// <summary>
        /// Find a matching RouteOptimizationResultCode with id
        /// </summary>
        /// <param name="routeOptimizationResultCodes">The list of available routeOptimizationResultCodes</param>
        /// <param name="resultId">The id to look for</param>
        /// <returns>The result code or null</returns>
        private static RouteOptimizationResultCode GetRouteOptimizationResultFromId(List<RouteOptimizationResultCode> routeOptimizationResultCodes, int resultId)
        {
            // Returns the first code whose id matches. A null list or no match gives null.
            if (routeOptimizationResultCodes == null)
                return null;
            return routeOptimizationResultCodes.FirstOrDefault(r => r.Id == resultId);
        }

        /// <summary>
        /// Find a matching RouteOptimizationStatusCode with id
        /// </summary>
        /// <param name="routeOptimizationStatusCodes">The list of available routeOptimizationStatusCodes</param>
        /// <param name="statusId">The id to look for</param>
        /// <returns>The status code or null</returns>
        private static RouteOptimizationStatusCode GetRouteOptimizationStatusFromId(List<RouteOptimizationStatusCode> routeOptimizationStatusCodes, int statusId)
        {
            // Same rule for status codes: the first match by id, or null when the list is null or
            // has no match.
            if (routeOptimizationStatusCodes == null)
                return null;
            return routeOptimizationStatusCodes.FirstOrDefault(s => s.Id == statusId);
        }

        /// <summary>
        /// Retrieves the cruise profile name from repository
        /// </summary>
        /// <param name="acftId">The id to find crusieprofile for</param>
        /// <param name="aircraftRepository">The aircraft repository</param>
        /// <param name="acftCruiseProfileType">Cruise profile type from Flighplan</param>
        /// <returns>The profile name or cruiseprofile id in string</returns>
        private static string GetAcftCruiseProfileName(ASInterfaces.UserInterfaces.IUser user, string acftId, int acftCruiseProfileId, Dictionary<string, IMAircraftRepository> aircraftRepository, string acftCruiseProfileType="")
        {
            // Fallbacks, in order: an unknown aircraft type gives the profile id as text. A
            // NONINDEXED type with a matching id gives that profile's name. Otherwise the
            // interpolated profile's name is used, or the id when that profile is null. For
            // example, an unknown aircraft and id 3 give "3".
            try
            {
                var type = GetAircraftTypeFromId(user, acftId, aircraftRepository);
                if (type == null)
                {
                    return acftCruiseProfileId.ToString();
                }
                if (!string.IsNullOrEmpty(acftCruiseProfileType) && acftCruiseProfileType.Equals("NONINDEXED") && type.CruiseProfileList.Where(c => c.Id == acftCruiseProfileId).Any())
                {
                    // Single throws when more than one profile has the id. The catch below then
                    // returns the aircraft registration instead of a profile name.
                    return type.CruiseProfileList.Where(c => c.Id == acftCruiseProfileId).Single().Name;
                }
                IEAircraftCruiseProfile itr = type.CruiseProfileList.CreateInterpolatedProfile(acftCruiseProfileId);
                return itr != null ? itr.Name : acftCruiseProfileId.ToString();
            }
            catch (Exception)
            {
                // Any exception returns the aircraft registration, not the profile id, so the
                // column can show a registration in place of a profile name.
                return acftId;
            }
        }


        /// <summary>
        /// Retrieves aircraft type of an aircraft from repository
        /// </summary>
        /// <param name="user">The user</param>
        /// <param name="aircraftId">The aircraft to look up</param>
        /// <param name="aircraftRepository">The aircraft repository</param>
        /// <returns>The aircraft type or null</returns>
        private static EAircraftType GetAircraftTypeFromId(ASInterfaces.UserInterfaces.IUser user, string aircraftId, Dictionary<string, IMAircraftRepository> aircraftRepository)
        {
            // Uses IsNullOrWhiteSpace, so a registration made only of spaces also returns null
            // here. GetMassUnitFromAircraft checks only for null or empty.
            if (string.IsNullOrWhiteSpace(aircraftId) || user == null)
                return null;
            IEAircraft aircraft = null;
            var userName = user.UserName.UserName;
            if (aircraftRepository.ContainsKey(userName))
                aircraft = aircraftRepository[userName].GetAircraft(aircraftId);
            if (aircraft == null)
                return null;
            // The as cast gives null when the aircraft's type is not an EAircraftType, which
            // callers treat the same as an unknown aircraft.
            return aircraft.Type as EAircraftType;
        }

        /// <summary>
        /// Retrieves the aircraft configuration name from repository
        /// </summary>
        /// <param name="user">The user</param>
        /// <param name="acftId">The id to find configuration for</param>
        /// <param name="acftConfigurationId">The config id</param>
        /// <param name="aircraftRepository">The repo</param>
        /// <returns>Returns the config name or configurationId in string</returns>
        private static string GetAcftConfigurationName(ASInterfaces.UserInterfaces.IUser user, string acftId, int acftConfigurationId, Dictionary<string, IMAircraftRepository> aircraftRepository)
        {
            try
            {                
                // For example, id 0 becomes 1: if the type has configuration 1, its name is
                // returned; if the aircraft is unknown, the text "1" is returned.
                int confId = acftConfigurationId;
                if (confId == 0) confId = 1; // use default for aircraft if none, to avoid ui bugs
                var type = GetAircraftTypeFromId(user, acftId, aircraftRepository);
                if (type == null)
                {
                    return confId.ToString();
                }
                // The id is checked on the elements, and the name is taken from the element that
                // has that id.
                if (type.ConfigurationList.Any(c => c.Id == confId))
                    return type.ConfigurationList.First(c => c.Id == confId).Name;
                // When no configuration has the id, the id itself is returned as text.
                return confId.ToString();
            }
            catch (Exception)
            {
                // On an exception the original id is returned, so 0 shows as "0" here instead of
                // the substituted 1.
                return acftConfigurationId.ToString();
            }
        }

        /// <summary>
        /// Legacy converting leftover
        /// </summary>
        /// <param name="item">The item to convert</param>
        /// <param name="fltString">The flriplanstring for the item</param>
        /// <returns>The legacy item</returns>
        private static LegacyFlightListItem FlightToLegacyItem(FlightItem item, string fltString, string cbFlightlogId = null, string cbLogDownloadedBy = null, string cbLogDownloadedTime = null, string cbBLogUploadTime = null, int? scheduleFlightId = null, string externalFlightId = null, string typeOfFlight = null, List<string> passThroughDataList = null)
        {
            // Values are copied from the FlightItem, so airports, route and level must already be
            // set on it when this runs.
            string ACFT = item.ACFT;
            DateTime STD = item.STD;
            DateTime STA = item.STA;
            string AdepIcao = item.Adep;
            string DestIcao = item.Dest;
            string Alt1Icao = item.ALT1;
            string Alt2Icao = item.ALT2;
            string divertAlt = item.DALT;
            string route = item.ATCRoute;
            int level;
            // A flight level that is not a whole number gives 0, while "350" gives 350.
            bool resultId = int.TryParse(item.FlightLevel, out level);
            if (!resultId) level = 0;
            LegacyFlightListItem lfi = new LegacyFlightListItem(ACFT, STD, AdepIcao, DestIcao, Alt1Icao,
                                                                Alt2Icao, divertAlt, route, level);
            lfi.FLT = fltString;
            lfi.Ident = item.Ident;
            lfi.CBFlightlogID = cbFlightlogId;
            lfi.CBLogDownloadedBy = cbLogDownloadedBy;
            lfi.CBLogDownloadedTime = cbLogDownloadedTime;
            lfi.CBLogUploadTime = cbBLogUploadTime;
            lfi.PassThroughDataList = passThroughDataList;
            lfi.ExternalFlightId = externalFlightId;
            // The schedule id is set only when one is supplied, which happens only for scheduled
            // flights; otherwise the legacy default is kept.
            if (scheduleFlightId.HasValue) lfi.ScheduleFlightID = scheduleFlightId.Value;
            lfi.TypeOfFlight = typeOfFlight;
            // The arrival time comes from the item's STA, which only the scheduled-flight
            // converter sets.
            lfi.SchTimeArr = STA;
            return lfi;
        }
        #endregion
        #endregion
    }
}
