/*
 * Builds "no use" lists of an airport's SID and STAR procedures from availability entries in the
 * user's configuration. For each procedure kind, an Add method loads the entries and also gets the
 * airport's procedures from a new flight route controller. It reduces them to a
 * runway-to-identifier map through FilterByCSVAvailabilities and passes that map to
 * MSIDSTARAvailabilityManager. It then reads back all of the user's stored entries, flattens them,
 * and hands the result to the route controller.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASRoute.FlightRouteController;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.Collections.Generic;
using System.Linq;
using ASConfigurationEApp = ASConfiguration.EApplication;

namespace SelnoTix.Controller.FlightDataController
{
    public class SidStarAvailabilityHelper
    {
        /// <summary>
        /// Runs the SID pass and then the STAR pass; each pass checks the airport and the licence
        /// on its own.
        /// </summary>
        public void AddSidStarAvailabilitiesForAirport(IUser user, IAirport airport, EFlightSpecification flightSpecification)
        {
            this.AddSidAvailabilitiesForAirport(user, airport, flightSpecification);
            this.AddStarAvailabilitiesForAirport(user, airport, flightSpecification);
        }

        public void AddSidAvailabilitiesForAirport(IUser user, IAirport airport, EFlightSpecification flightSpecification)
        {
            if (airport == null)
            {
                return;
            }

            var userLicense = ASConfigurationEApp.GenericInstance.GetUserLicenseManager().GetUserLicense(user, false);
            // Skips the pass only when the user has licensed modules with RunwayToRunway enabled
            // and the runway selection manager reports false for this flight specification. A
            // missing licence or missing module data lets the pass continue.
            if (userLicense?.LicensedModules != null && userLicense.LicensedModules.RunwayToRunway && !ASConfigurationEApp.UserInstance(user).RunwaySelectionManager.GetNoUseSidStars(flightSpecification))
            {
                return;
            }

            var csvAvailabilities = ASConfigurationEApp.UserInstance(user).SIDSTARAvailabilityManager.GetSIDSTARAvailability(flightSpecification);

            var flightRouteController = new FlightRouteControllerFactory().CreateFlightRouteController(flightSpecification.User, flightSpecification.DepartureTime, null, null);
            ESIDCollection sidCollection = flightRouteController.GetSidCollection(airport);
            // A missing collection or a missing inner list becomes an empty list, so filtering
            // yields an empty map.
            List<ISidStarWrapper> sidList = sidCollection == null || sidCollection.SIDCollection == null ? new List<ISidStarWrapper>() : sidCollection.SIDCollection;
            var filteredSidList = FilterByCSVAvailabilities(sidList, csvAvailabilities, flightSpecification);

            MSIDSTARAvailabilityManager.AddNoUseSids(user, airport.Identifier, filteredSidList);
            var allNoUseSIDs = MSIDSTARAvailabilityManager.GetAllNoUseSidsForUser(user);
            var noUseNodes = new Dictionary<string, List<string>>();
            // Flattens the user's stored entries: for each outer key, the names from every inner
            // list are concatenated into one list. The inner keys are dropped, and duplicates
            // across inner lists are kept.
            foreach (string rwy in allNoUseSIDs.Keys)
            {
                noUseNodes.Add(rwy, new List<string>());
                foreach (List<string> procedureNames in allNoUseSIDs[rwy].Values)
                {
                    noUseNodes[rwy].AddRange(procedureNames);
                }
            }
            // The flattened map covers every key the manager returned for the user, and it is
            // passed under this airport's identifier alone.
            flightRouteController.SetNoUseSids(new Dictionary<string, Dictionary<string, List<string>>>() { { airport.Identifier, noUseNodes } });
        }

        /// <summary>
        /// Mirrors the SID pass step for step, using the STAR collection, AddNoUseStars,
        /// GetAllNoUseStarsForUser and SetNoUseStars.
        /// </summary>
        public void AddStarAvailabilitiesForAirport(IUser user, IAirport airport, EFlightSpecification flightSpecification)
        {
            if (airport == null)
            {
                return;
            }

            var userLicense = ASConfigurationEApp.GenericInstance.GetUserLicenseManager().GetUserLicense(user, false);
            if (userLicense?.LicensedModules != null && userLicense.LicensedModules.RunwayToRunway && !ASConfigurationEApp.UserInstance(user).RunwaySelectionManager.GetNoUseSidStars(flightSpecification))
            {
                return;
            }

            var csvAvailabilities = ASConfigurationEApp.UserInstance(user).SIDSTARAvailabilityManager.GetSIDSTARAvailability(flightSpecification);

            var flightRouteController = new FlightRouteControllerFactory().CreateFlightRouteController(flightSpecification.User, flightSpecification.DepartureTime, null, null);
            ESTARCollection starCollection = flightRouteController.GetStarCollection(airport);
            List<ISidStarWrapper> starList = starCollection == null || starCollection.STARCollection == null ? new List<ISidStarWrapper>() : starCollection.STARCollection;
            var filteredStarList = FilterByCSVAvailabilities(starList, csvAvailabilities, flightSpecification);

            MSIDSTARAvailabilityManager.AddNoUseStars(user, airport.Identifier, filteredStarList);
            var allNoUseSTARs = MSIDSTARAvailabilityManager.GetAllNoUseStarsForUser(user);
            var noUseNodes = new Dictionary<string, List<string>>();
            foreach (string rwy in allNoUseSTARs.Keys)
            {
                noUseNodes.Add(rwy, new List<string>());
                foreach (List<string> procedureNames in allNoUseSTARs[rwy].Values)
                {
                    noUseNodes[rwy].AddRange(procedureNames);
                }
            }
            flightRouteController.SetNoUseStars(new Dictionary<string, Dictionary<string, List<string>>>() { { airport.Identifier, noUseNodes } });
        }

        /// <summary>
        /// Groups matching procedures by the matched entry's Runway, not by the procedure's own
        /// runway. Example: if procedures A and B both match entries with Runway 27, the result is
        /// {27: [A, B]}. Unmatched and null procedures are left out, and an identifier appears at
        /// most once per runway.
        /// </summary>
        private Dictionary<string, List<string>> FilterByCSVAvailabilities(IEnumerable<ISidStarWrapper> procedures, IEnumerable<IESIDSTARAvailability> csvAvailabilities, IEFlightSpecification flightSpecification)
        {
            // With no entries, no procedure can match, so an empty map is returned early.
            if (csvAvailabilities == null || !csvAvailabilities.Any())
            {
                return new Dictionary<string, List<string>>();
            }
           
            Dictionary<string, List<string>> noUseSidStars = new Dictionary<string, List<string>>();
            foreach (ISidStarWrapper procedure in procedures)
            {
                if (procedure == null)
                {
                    continue;
                }

                var csvProcedure = FilterByCSVAvailabilities(procedure, csvAvailabilities, flightSpecification);
                if (csvProcedure != null)
                {
                    if (!noUseSidStars.ContainsKey(csvProcedure.Runway))
                    {
                        noUseSidStars.Add(csvProcedure.Runway, new List<string>());
                    }
                    if (!noUseSidStars[csvProcedure.Runway].Contains(procedure.Identifier))
                    {
                        noUseSidStars[csvProcedure.Runway].Add(procedure.Identifier);
                    }
                }
            }
            return noUseSidStars;
        }

        /// <summary>
        /// Returns the first entry that passes every condition, or null when none does. The query
        /// runs lazily, so an exception raised inside a condition, such as one caused by a null
        /// entry, surfaces at FirstOrDefault inside the try and is caught.
        /// </summary>
        public IESIDSTARAvailability FilterByCSVAvailabilities(ISidStarWrapper procedure, IEnumerable<IESIDSTARAvailability> csvAvailabilities, IEFlightSpecification flightSpecification)
        {
            try
            {
                // An entry must have the procedure's airport identifier and a null or equal
                // aircraft. Exactly one of PointId and ProcedureIdent must be set, so entries with
                // both or neither never match, and that field must equal the procedure's enroute
                // point or identifier. Time bounds are inclusive, with a null bound left open, and
                // FromToAirport must be null or the destination. Example: PointId P with an empty
                // ProcedureIdent matches each procedure at that airport whose enroute point is P.
                return csvAvailabilities
                    .Where(a => a.Airport != null && a.Airport.Identifier == procedure.AirportIdentifier)
                    .Where(a => a.TypeOfAircraft == null || a.TypeOfAircraft.Equals(flightSpecification.Aircraft))
                    .Where(a => String.IsNullOrWhiteSpace(a.PointId) != string.IsNullOrWhiteSpace(a.ProcedureIdent))
                    .Where(a => String.IsNullOrWhiteSpace(a.PointId) || a.PointId == procedure.EnroutePointIdentifier)
                    .Where(a => String.IsNullOrWhiteSpace(a.ProcedureIdent) || a.ProcedureIdent == procedure.Identifier)
                    .Where(a => a.FromTime == null || a.FromTime <= flightSpecification.DepartureTime)
                    .Where(a => a.ToTime == null || a.ToTime >= flightSpecification.DepartureTime)
                    .Where(a => a.FromToAirport == null || a.FromToAirport == flightSpecification.DestinationAirport).FirstOrDefault();
            }
            catch (Exception e)
            {
                // Logs the procedure's identifier, runway and enroute point, writing NULL for
                // missing values, and treats the failure as no match.
                ASLogManager.Instance.GetLogger(typeof(SidStarAvailabilityHelper)).Warning("Procedure:" + (procedure?.Identifier ?? "NULL") + " Runway:" + (procedure?.RunwayIdentifier ?? "NULL") + " Point:" + (procedure?.EnroutePointIdentifier ?? "NULL"), e);
                return null;
            }
        }
    }
}
