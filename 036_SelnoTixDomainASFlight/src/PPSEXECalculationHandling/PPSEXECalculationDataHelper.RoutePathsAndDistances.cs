/*
 * Builds route point lists for a flight specification and derives the distance, airport and crew
 * values that go with them. Each route path is made in a fixed order: the ATC route text is
 * resolved against a navigation lookup, the complete path is read from the route, each point's nav
 * type and IFR/VFR rule are set in place, and the points are handed to GetFLTRoute. Distances come
 * from the points' accumulated distance strings. Airport categories are written as a
 * brace-wrapped, JSON-like string. Additional SID/STAR distances and crew and catering values are
 * written onto an FLTFile.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver;
using SelnoTix.Business.Logic.Aviation.Route.Converter;
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASInterfaces.NavLookup;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.ASRoute.Route_entities;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASStringUtility;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.AtcRouteResolver;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using ConfigurationUtilities;
using NavLookup;
using Newtonsoft.Json;
using Unity;
using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;
using static SelnoTix.Domain.ASFlight.FlightSpecification.EFlightSpecification;

namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling {
  public partial class PPSEXECalculationDataHelper : IPPSEXECalculationDataHelper {
    /// <summary>
    /// Read by GetAirportCategoryForAirport without a null check, so it must be assigned before
    /// airport categories are formatted.
    /// </summary>
    private IMAdditionalAirportInformationManager m_AdditionalAirportInformationManager;

    /// <summary>
    /// Returns an empty list for a null specification; otherwise asks the destination route
    /// controller for a route built from the route text "DCT" and runs the usual resolve, path, nav
    /// type, flight rule and conversion steps on it.
    /// </summary>
    private IEnumerable<FLTRoutePoint> GetDefaultRoutePath(EFlightSpecification flightSpec) {
      var retVal = new List<FLTRoutePoint>();
      if (flightSpec == null) {
        return retVal;
      }

      EFlightRoute flightRoute = flightSpec.DestinationFlightRouteController.CreateFlightRoute(
        flightSpec.FlightRules,
        "DCT",
        true
      );
      // Resolution failures are only logged, and unlike GetCompleteRoutePathFromATCRoute this
      // method does not check ResolvedAtcRoute afterwards before reading the path.
      UpdateResolvedATCRoute(flightRoute, flightSpec.DepartureTime, flightSpec.User);
      IEnumerable<ResolvedATCRoutePoint> refinedRoutePoints = flightRoute.GetCompleteRoutePath();
      // Nav types and flight rules are written onto the point objects themselves, so both updates
      // must run before GetFLTRoute reads the points.
      UpdateNavPointTypesInRoutePath(refinedRoutePoints, flightSpec.DepartureTime, flightSpec.User);
      UpdateFlightRulesInRoutePath(refinedRoutePoints, flightRoute);
      retVal = GetFLTRoute(refinedRoutePoints, flightRoute, flightSpec.DepartureTime, false).ToList();
      return retVal;
    }

    /// <summary>
    /// Resolves the route only when it has no resolved ATC route yet, and returns an empty list
    /// when it still has none afterwards, for example because resolution threw and was logged.
    /// isDPPlanningRoute is passed through unchanged to GetFLTRoute.
    /// </summary>
    private IEnumerable<FLTRoutePoint> GetCompleteRoutePathFromATCRoute(
      EFlightRoute flightRoute,
      DateTime dateTime,
      IUser user,
      bool isDPPlanningRoute = false
    ) {
      var retVal = new List<FLTRoutePoint>();
      if (flightRoute == null) {
        return retVal;
      }

      if (flightRoute.ResolvedAtcRoute == null) {
        UpdateResolvedATCRoute(flightRoute, dateTime, user);
      }

      if (flightRoute.ResolvedAtcRoute == null) {
        return retVal;
      }

      IEnumerable<ResolvedATCRoutePoint> refinedRoutePoints = flightRoute.GetCompleteRoutePath();
      UpdateNavPointTypesInRoutePath(refinedRoutePoints, dateTime, user);
      UpdateFlightRulesInRoutePath(refinedRoutePoints, flightRoute);
      return GetFLTRoute(refinedRoutePoints, flightRoute, dateTime, isDPPlanningRoute);
    }

    /// <summary>
    /// Resolves the PDP route on every call, even when a resolved route is already stored; the
    /// delegated call resolves again only if ResolvedAtcRoute is still null.
    /// </summary>
    private IEnumerable<FLTRoutePoint> GetCompleteRoutePathFromPDPATCRoute(
      EPDPRoute pdpRoute,
      DateTime departureTime,
      IUser user
    ) {
      var retVal = new List<FLTRoutePoint>();
      if (pdpRoute == null) {
        return retVal;
      }

      UpdateResolvedATCRoute(pdpRoute, departureTime, user);
      return GetCompleteRoutePathFromATCRoute(pdpRoute, departureTime, user);
    }

    /// <summary>
    /// Carries the IFR/VFR state forward along the path: it starts from the route's initial rule, a
    /// point with a non-empty rule switches the state, and a point without one inherits it.
    /// Example: an IFR route with point rules null, "vfr", null, "IFR" ends up with IFR, VFR, VFR,
    /// IFR.
    /// </summary>
    private void UpdateFlightRulesInRoutePath(
      IEnumerable<ResolvedATCRoutePoint> routePath,
      EFlightRoute flightRoute
    ) {
      if (routePath == null || !routePath.Any() || flightRoute == null) {
        return;
      }

      IfrVfrRules previousIfrVfr = GetInitialFlightRules(flightRoute);
      foreach (ResolvedATCRoutePoint routePoint in routePath) {
        previousIfrVfr = GetIfrVfrChange(routePoint, previousIfrVfr);
        routePoint.FlightRules = previousIfrVfr.ToString();
      }
    }

    /// <summary>
    /// The comparison ignores case, and any non-empty value other than "VFR" ("IFR", "Y", anything
    /// else) yields IFR; a null point or an empty rule keeps the incoming state.
    /// </summary>
    private IfrVfrRules GetIfrVfrChange(ResolvedATCRoutePoint routePoint, IfrVfrRules ifrVfrRules) {
      if (routePoint == null || string.IsNullOrEmpty(routePoint.FlightRules)) {
        return ifrVfrRules;
      }

      return routePoint.FlightRules.ToLowerInvariant() == IfrVfrRules.VFR.ToString().ToLowerInvariant() ? IfrVfrRules.VFR : IfrVfrRules.IFR;
    }

    /// <summary>
    /// Visual flight rules and VFR-then-IFR rules start as VFR; any other rule type, and a null
    /// route or null rules, start as IFR.
    /// </summary>
    private IfrVfrRules GetInitialFlightRules(EFlightRoute flightRoute) {
      if (flightRoute == null || flightRoute.FlightRules == null) {
        return IfrVfrRules.IFR;
      }

      bool isVfrFlight = flightRoute.FlightRules is EVisualFlightRules || flightRoute.FlightRules is VFRThenIFRFlightRule;
      return isVfrFlight ? IfrVfrRules.VFR : IfrVfrRules.IFR;
    }

    private void UpdateNavPointTypesInRoutePath(IEnumerable<ResolvedATCRoutePoint> routePath, DateTime dateTime, IUser user) {
      if (routePath == null || !routePath.Any()) {
        return;
      }

      // When the lookup is null or not an INavLookupService, the points' types are left unchanged.
      var navLookup = GetNavLookup(dateTime, user) as INavLookupService;
      if (navLookup == null) {
        return;
      }

      foreach (ResolvedATCRoutePoint routePoint in routePath) {
        ATCRouteConverter.UpdateTypeUsingNavLookupService(routePoint, navLookup);
      }
    }

    /// <summary>
    /// On success, stores the resolved route and the airspaces (from GetFirListFromResolvedRoute)
    /// on flightRoute. Any exception, including a failed cast of the departure or destination to
    /// EAirportRoutePart, is caught and logged at debug level, which leaves flightRoute as it was.
    /// A null route or a null nav lookup returns without doing anything.
    /// </summary>
    private void UpdateResolvedATCRoute(EFlightRoute flightRoute, DateTime dateTime, IUser user) {
      if (flightRoute == null) {
        return;
      }

      IPPS8NavLookupService navLookup = GetNavLookup(dateTime, user);
      if (navLookup == null) {
        return;
      }

      var sidStarInfo = new SidStarInfo { SidStrategy = SidStarStrategyType.Default, StarStrategy = SidStarStrategyType.Default };
      var routeResolverManager = new ATCRouteResolverManager(navLookup);
      // Declared outside the try block so the log message can include the route text that failed.
      string atcRouteToResolve = string.Empty;

      try {
        atcRouteToResolve = flightRoute.ATCRouteWithoutSIDSTAR;
        // PDP and RCF routes are resolved from their original route text without SID/STAR rather
        // than from ATCRouteWithoutSIDSTAR.
        if (flightRoute is EPDPRoute) {
          atcRouteToResolve = (flightRoute as EPDPRoute).GetOriginalATCRouteWithoutSIDSTAR();
        }

        if (flightRoute is ERCFRoute) {
          atcRouteToResolve = (flightRoute as ERCFRoute).GetOriginalATCRouteWithoutSIDSTAR();
        }

        IATCRouteResolverResult resolverResult = routeResolverManager.ResolveAtcRoute(
          ((EAirportRoutePart)flightRoute.DepartureAirport).Airport.Identifier,
          ((EAirportRoutePart)flightRoute.DestinationAirport).Airport.Identifier,
          atcRouteToResolve,
          flightRoute.FlightLevel,
          sidStarInfo
        );
        IEnumerable<EAirspace> airspaceList = routeResolverManager.GetFirListFromResolvedRoute(dateTime, resolverResult);
        flightRoute.SetResolvedAtcRoute(resolverResult.ResolvedRoute, airspaceList);
      } catch (Exception ex) {
        ASLogManager.Instance.GetLogger(GetType()).Debug("ATC route " + atcRouteToResolve + " could not be resolved.", ex);
      }
    }

    /// <summary>
    /// Returns an empty string when the flight is not an ERA flight or when no ERA airport
    /// identifier is set.
    /// </summary>
    private string GetERAAirport(EFlightSpecification flightSpec) {
      if (!GetIsERAFlight(flightSpec)) {
        return "";
      }

      if (flightSpec.ERAAirport != null && flightSpec.ERAAirport.Identifier != null) {
        return flightSpec.ERAAirport.Identifier;
      }

      return "";
    }

    /// <summary>
    /// A flight counts as ERA when it is flagged directly, or when it uses reduced contingency fuel
    /// and its RCF settings mark it as an RCF ERA flight.
    /// </summary>
    private bool GetIsERAFlight(EFlightSpecification flightSpec) {
      if (flightSpec == null) {
        return false;
      }

      if (flightSpec.IsERAFlight) {
        return true;
      }

      return flightSpec.IsReducedContingencyFuel && flightSpec.RcfSettings != null && flightSpec.RcfSettings.IsRCFERAFlight ? true : false;
    }

    /// <summary>
    /// Measures from the first point whose identifier equals fromWaypoint to the last point, using
    /// rounded accumulated distances; a null or empty fromWaypoint measures from the first point.
    /// Example: points A 10.4, B 55.6, C 120.7, measured from B, give 121 - 56 = 65. When no point
    /// matches, the result is 0.
    /// </summary>
    private double GetWaypointListDistanceFromWaypoint(IEnumerable<FLTRoutePoint> waypointList, string fromWaypoint) {
      if (waypointList == null || !waypointList.Any()) {
        return 0;
      }

      bool isFromWaypointFound = string.IsNullOrEmpty(fromWaypoint);
      var retVal = 0;
      var dist = -1;
      foreach (FLTRoutePoint waypoint in waypointList) {
        if (waypoint.Identifier == fromWaypoint) {
          isFromWaypointFound = true;
        }

        if (isFromWaypointFound) {
          // The base is taken only once, so a later point with the same identifier does not reset
          // it.
          if (dist < 0) {
            dist = (int)Math.Round(waypoint.AccumulatedDistance.ParseToDouble(0d), 0);
          }

          retVal = (int)Math.Round(waypoint.AccumulatedDistance.ParseToDouble(0d), 0) - dist;
        }
      }

      return isFromWaypointFound ? retVal : 0;
    }

    /// <summary>
    /// Gives the total route distance as the last point's accumulated distance, without rounding,
    /// or 0 for a null or empty list.
    /// </summary>
    private double GetWaypointListDistance(IEnumerable<FLTRoutePoint> waypointList) {
      return waypointList == null || !waypointList.Any() ? 0 : waypointList.Last().AccumulatedDistance.ParseToDouble(0d);
    }

    private string FormatAirportCategories(IUser user, IEFlightSpecification flightSpec) {
      if (flightSpec == null) {
        return string.Empty;
      }

      // The fixed roles come first, in this order, whether or not each airport is set; null
      // airports are dropped later by FormatAirportCategory.
      var airportList = new List<KeyValuePair<string, IAirport>>() {
        new KeyValuePair<string, IAirport>("DEP", flightSpec.DepartureAirport),
        new KeyValuePair<string, IAirport>("DEST", flightSpec.DestinationAirport),
        new KeyValuePair<string, IAirport>("ALT", flightSpec.ALT1),
        new KeyValuePair<string, IAirport>("ALT2", flightSpec.ALT2),
        new KeyValuePair<string, IAirport>("TOALT", flightSpec.DALT)
      };
      if (flightSpec.StandardAlternateAirportList != null && flightSpec.StandardAlternateAirportList.Any()) {
        foreach (IEStandardAlternateAirport saapt in flightSpec.StandardAlternateAirportList) {
          // A standard alternate is added as ADDAPT only when it is not already ALT1, ALT2 or
          // DALT; it is not checked against the departure, the destination or the other standard
          // alternates.
          if (saapt.AlternateAirport.Identifier != flightSpec.ALT1?.Identifier &&
              saapt.AlternateAirport.Identifier != flightSpec.ALT2?.Identifier &&
              saapt.AlternateAirport.Identifier != flightSpec.DALT?.Identifier) {
            airportList.Add(new KeyValuePair<string, IAirport>("ADDAPT", saapt.AlternateAirport));
          }
        }
      }

      var airportCategoryList = new List<string>();
      foreach (KeyValuePair<string, IAirport> kvp in airportList) {
        string formattedString = FormatAirportCategory(user, kvp.Key, kvp.Value);
        if (!string.IsNullOrEmpty(formattedString)) {
          airportCategoryList.Add(formattedString);
        }
      }

      // The quadruple braces in this interpolated string produce two literal braces on each side,
      // so the result looks like {{"AirportCategories":[...]}}, and each element has the same
      // doubled braces.
      return $"{{{{\"AirportCategories\":[{string.Join(",", airportCategoryList)}]}}}}";
    }

    /// <summary>
    /// Returns null for a null airport or a null or empty identifier, and the caller skips null
    /// results. A known airport gives, for example, {{"ICAO":"EDDF","Category":"A","Type":"DEP"}},
    /// with an empty Category when none is stored.
    /// </summary>
    private string FormatAirportCategory(IUser user, string airportTypeString, IAirport airport) {
      if (airport == null) {
        return null;
      }

      if (airport.Identifier == null) {
        return null;
      }

      if (airport.Identifier == null) {
        return null;
      }

      if (string.IsNullOrEmpty(airport.Identifier)) {
        return null;
      }

      string airportCategory = GetAirportCategoryForAirport(user, airport);
      return
        $"{{{{\"ICAO\":\"{airport.Identifier}\",\"Category\":\"{(string.IsNullOrEmpty(airportCategory) ? string.Empty : airportCategory)}\",\"Type\":\"{airportTypeString}\"}}}}";
    }

    /// <summary>
    /// Looks up the additional information by the airport identifier and returns an empty string
    /// when there is no entry or the entry has no category.
    /// </summary>
    private string GetAirportCategoryForAirport(IUser user, IAirport airport) {
      if (airport == null) {
        return string.Empty;
      }

      IEAdditionalAirportInfo additionalAirportInfo = m_AdditionalAirportInformationManager.GetAdditionalAirportInfoByAirportICAOCode(airport.Identifier);
      if (additionalAirportInfo == null) {
        return string.Empty;
      }

      return additionalAirportInfo.AirportCategory ?? string.Empty;
    }

    /// <summary>
    /// Maps the five known type-of-flight values to the matching custom string in the account's
    /// feature configuration; any other type, or a null type or account, gives an empty string.
    /// </summary>
    private string FindCustomTypeOfFlight(IEATCTypeOfFlight type, IAccount account) {
      if (type == null || account == null) {
        return string.Empty;
      }

      switch (type.Type) {
        case IEATCTypeOfFlightEnum.ScheduledTransport:
          return ConfigurationHelper.GetConfiguration(account).Features.CustomTypeOfFlightS;
        case IEATCTypeOfFlightEnum.NonScheduledTransport:
          return ConfigurationHelper.GetConfiguration(account).Features.CustomTypeOfFlightN;
        case IEATCTypeOfFlightEnum.GeneralAviation:
          return ConfigurationHelper.GetConfiguration(account).Features.CustomTypeOfFlightG;
        case IEATCTypeOfFlightEnum.Military:
          return ConfigurationHelper.GetConfiguration(account).Features.CustomTypeOfFlightM;
        case IEATCTypeOfFlightEnum.SpecialMilitary:
          return ConfigurationHelper.GetConfiguration(account).Features.CustomTypeOfFlightX;
        default:
          return string.Empty;
      }
    }

    /// <summary>
    /// For the main route and for each alternate that is set (ALT1, ALT2 and DALT), combines the
    /// specification's manual extra distance with the SID or STAR extra distance of the matching
    /// route. The FLTFile fields of an alternate that is not set are left unchanged.
    /// </summary>
    private void SetAdditionalSIDSTARDistances(FLTFile retval, IUser user, EFlightSpecification flightSpec) {
      if (flightSpec == null || retval == null || flightSpec.DepartureAirport == null || flightSpec.DestinationAirport == null) {
        return;
      }

      double? additionalDistanceDEP = null;
      double? additionalDestinationDistance = null;
      if (flightSpec.DepartureAirport != null) {
        additionalDistanceDEP = null;
        if (flightSpec.FlightRoute?.SID != null) {
          additionalDistanceDEP = flightSpec.FlightRoute.SID.AdditionalDistance;
        }

        retval.AdditionalSIDDistance = GetAdditionalDistance(flightSpec.AdditionalSIDDistance, additionalDistanceDEP);
      }

      if (flightSpec.DestinationAirport != null) {
        additionalDestinationDistance = null;
        if (flightSpec.FlightRoute?.STAR != null) {
          additionalDestinationDistance = flightSpec.FlightRoute.STAR.AdditionalDistance;
        }

        retval.AdditionalSTARDistance = GetAdditionalDistance(flightSpec.AdditionalSTARDistance, additionalDestinationDistance);
      }

      if (flightSpec.ALT1 != null) {
        additionalDistanceDEP = null;
        if (flightSpec.ALT1Route?.SID != null) {
          additionalDistanceDEP = flightSpec.ALT1Route.SID.AdditionalDistance;
        }

        retval.AdditionalDEPALT1Distance = GetAdditionalDistance(flightSpec.AdditionalDEPALT1Distance, additionalDistanceDEP);
        additionalDestinationDistance = null;
        if (flightSpec.ALT1Route?.STAR != null) {
          additionalDestinationDistance = flightSpec.ALT1Route.STAR.AdditionalDistance;
        }

        retval.AdditionalSTARALT1Distance = GetAdditionalDistance(flightSpec.AdditionalSTARAlt1Distance, additionalDestinationDistance);
      }

      if (flightSpec.ALT2 != null) {
        additionalDistanceDEP = null;
        if (flightSpec.ALT2Route?.SID != null) {
          additionalDistanceDEP = flightSpec.ALT2Route.SID.AdditionalDistance;
        }

        retval.AdditionalDEPALT2Distance = GetAdditionalDistance(flightSpec.AdditionalDEPALT2Distance, additionalDistanceDEP);
        additionalDestinationDistance = null;
        if (flightSpec.ALT2Route?.STAR != null) {
          additionalDestinationDistance = flightSpec.ALT2Route.STAR.AdditionalDistance;
        }

        retval.AdditionalSTARALT2Distance = GetAdditionalDistance(flightSpec.AdditionalSTARAlt2Distance, additionalDestinationDistance);
      }

      if (flightSpec.DALT != null) {
        additionalDistanceDEP = null;
        if (flightSpec.DALTRoute?.SID != null) {
          additionalDistanceDEP = flightSpec.DALTRoute.SID.AdditionalDistance;
        }

        retval.AdditionalDEPTODistance = GetAdditionalDistance(flightSpec.AdditionalDEPTOALTDistance, additionalDistanceDEP);
        additionalDestinationDistance = null;
        if (flightSpec.DALTRoute?.STAR != null) {
          additionalDestinationDistance = flightSpec.DALTRoute.STAR.AdditionalDistance;
        }

        retval.AdditionalSTARTODistance = GetAdditionalDistance(flightSpec.AdditionalSTARTOAltDistance, additionalDestinationDistance);
      }
    }

    /// <summary>
    /// Adds the route's SID/STAR distance to the manual distance, counting a missing manual
    /// distance as 0, and returns null only when both are missing. Examples: 5 and 2.5 give "7.5",
    /// null and 3 give "3", 5 and null give "5". The sum is formatted with the current culture.
    /// </summary>
    private string GetAdditionalDistance(int? flightSpecAdditionalDistance, double? flightRouteAdditionalDistance) {
      string retVal = flightSpecAdditionalDistance.HasValue ? flightSpecAdditionalDistance.ToString() : null;
      if (flightRouteAdditionalDistance.HasValue) {
        retVal = ((flightSpecAdditionalDistance.HasValue ? flightSpecAdditionalDistance : 0) + flightRouteAdditionalDistance).ToString();
      }

      return retVal;
    }

    private string GetCrewWeight(EFlightSpecification flightSpec, IECrew crew) {
      // Load type 3 reports zero crew weight. Otherwise the role weight is given in pounds,
      // formatted with the invariant culture.
      if (flightSpec.SelectedLoadType?.TypeId == 3) {
        return "0";
      }

      return crew.CrewRole.Weight.In(new Pound()).ToString(CultureInfo.InvariantCulture);
    }

    /// <summary>
    /// Returns, formatted with the invariant culture, the station base value of the first crew
    /// compartment that holds a crew member with the given type and role name. It returns an empty
    /// string when there is no structure or compartment list, when the list is not an
    /// ECrewCompartmentList or is empty, or when no compartment matches.
    /// </summary>
    private string GetArmByCrewType(EStructure aircraftStructure, CrewType crewType, string crewRoleName) {
      if (aircraftStructure == null || aircraftStructure.CrewCompartmentList == null) {
        return string.Empty;
      }

      var crewCompartmentList = aircraftStructure.CrewCompartmentList as ECrewCompartmentList;
      if (crewCompartmentList == null || !crewCompartmentList.Any()) {
        return string.Empty;
      }

      foreach (IECrewCompartment crewCompartment in crewCompartmentList) {
        if (crewCompartment.GetCrew().Any(c => c.CrewRole.Type == crewType && c.CrewRole.Name == crewRoleName)) {
          double retVal = ((ECrewCompartment)crewCompartment).Specification.Station.BaseValue;
          return retVal.ToString(CultureInfo.InvariantCulture);
        }
      }

      return string.Empty;
    }

    /// <summary>
    /// Follows the same rule as GetCrewWeight: load type 3 reports "0"; otherwise the role weight
    /// is given in pounds with the invariant culture.
    /// </summary>
    private string GetCateringWeight(EFlightSpecification flightSpec, IECrewRole role) {
      if (flightSpec.SelectedLoadType?.TypeId == 3) {
        return "0";
      }

      return role.Weight.In(new Pound()).ToString(CultureInfo.InvariantCulture);
    }
  }
}
