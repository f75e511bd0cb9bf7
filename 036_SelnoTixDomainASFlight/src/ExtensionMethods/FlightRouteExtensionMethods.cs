using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using Unity;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver;
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;
using SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.Entity.FlightValidation;
using SelnoTix.Domain.ASFlight.Exceptions;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightSpecification;

using SelnoTix.Domain.ASFlight.Mediator.Validation;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.ASRoute.FlightRouteController;
using SelnoTix.Domain.RouteGeneration.Entities;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.GenerateRouteServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Currency;
using SelnoTix.Utility.ASUnits.Length;
using IUser = ASInterfaces.UserInterfaces.IUser;
using WebServices = SelnoTix.Foundation.ASWebServices;

namespace SelnoTix.Domain.ASFlight.ExtensionMethods
{
    public static class FlightRouteExtensionMethods
    {
        #region Constants

        /// <summary>
        /// Optimization type that GetCheapestRoute uses by default; CreateAutoRouteRequest maps any
        /// value other than CALVELIA_OPTIMIZATION to the Distance configuration of the request.
        /// </summary>
        public const string DISTANCE_OPTIMIZATION = "Distance";
        /// <summary>
        /// GetCheapestRoute uses this value when the user settings have IsCALVELIA set, and
        /// CreateAutoRouteRequest matches it with an exact, case-sensitive Equals to pick the
        /// CALVELIA distance configuration.
        /// </summary>
        public const string CALVELIA_OPTIMIZATION = "CALVELIA";

        #endregion

        #region Public methods

        /// <summary>
        /// Creates a new flight route of type SelnoTix.Domain.ASRoute.ECustomFlightRoute
        /// Note that if iFlightSpec is null or the route cannot be created null will be returned
        /// </summary>
        /// <param name="iFlightSpec"></param>
        /// <param name="ATCRoute"></param>
        /// <param name="SIDId"></param>
        /// <param name="STARId"></param>
        /// <param name="FMSId"></param>
        /// <param name="routeName"></param>
        /// <param name="routeKey"></param>
        /// <param name="routeRemarks"></param>
        /// <param name="routeSource">String value from SelnoTix.Domain.ASRoute.Entity.ERouteSource</param>
        /// <returns>null or SelnoTix.Domain.ASRoute.ECustomFlightRoute</returns>
        public static EFlightRoute CreateCustomFlightRoute(EFlightSpecification iFlightSpec, string ATCRoute, string SIDId, string STARId, string FMSId, string routeName, string routeKey, string routeRemarks, string routeSource )
        {
            // Stays null when no specification is given, so callers must check the result.
            EFlightRoute lResult = null;

            if (iFlightSpec != null)
            {
                EFlightSpecification lSpec                  = iFlightSpec as EFlightSpecification;
                var lAtcRoute                               = ATCRoute;

                // The SID is put in front only when the route text does not already start with it.
                // For example, SIDId "ABC1A" and ATCRoute "XYZ UL1 DEF" give "ABC1A XYZ UL1 DEF".
                // The STAR below is appended the same way, only when the text does not already end
                // with it.
                if (!string.IsNullOrEmpty(SIDId) && !lAtcRoute.StartsWith(SIDId))
                {
                    lAtcRoute = $"{SIDId} {lAtcRoute}";
                }

                if (!string.IsNullOrEmpty(STARId) &&  !lAtcRoute.EndsWith(STARId))
                {
                    lAtcRoute = $"{lAtcRoute} {STARId}";
                }

                // The empty route is built from the combined text through the specification's
                // destination controller. CreateCustomFlightRoute then receives that route
                // together with the caller's original ATCRoute, without the added SID and STAR,
                // and the flight-level flag set to true.
                EFlightRoute empyRoute                      = lSpec.DestinationFlightRouteController.CreateFlightRoute(lSpec.FlightRules, lAtcRoute);
                bool shouldUserFlightLevelOperator          = true;
                lResult                                     = lSpec.DestinationFlightRouteController.CreateCustomFlightRoute(empyRoute, ATCRoute, shouldUserFlightLevelOperator);
                // These properties are set after the controller returns, so values the controller
                // set on the same properties are overwritten. The flight level always comes from
                // the specification.
                lResult.RouteRemarks                        = routeRemarks;
                lResult.FMSId                               = FMSId;
                lResult.FlightLevel                         = lSpec.Flightlevel;
                lResult.RouteName                           = routeName;
                // The text source is mapped by ShortName in SetRouteSource, and a null or unknown
                // value becomes the custom route source.
                lResult.RouteSource                         = SetRouteSource(routeSource);

                // This must run after the route exists, because it reads route.SID and route.STAR
                // to attach configured extra distances to them.
                UpdateAdditionalProcedureDistance(lSpec.User, lResult);

            }

            return lResult;
        }

        /// <summary>
        /// Creates a new flight route of type SelnoTix.Domain.ASRoute.ECompanyFlightRoute
        /// Note that if iFlightSpec is null or the route cannot be created null will be returned
        /// </summary>
        /// <param name="iFlightSpec"></param>
        /// <param name="iUseSpecifiedATCRoutingForFiling"></param>
        /// <param name="FMSId"></param>
        /// <param name="routeName"></param>
        /// <param name="routeKey"></param>
        /// <param name="routeRemarks"></param>
        /// <param name="ATCRoute"></param>
        /// <param name="SIDId"></param>
        /// <param name="STARId"></param>
        /// <returns>SelnoTix.Domain.ASRoute.ECompanyFlightRoute or null</returns>
        public static ECompanyFlightRoute CreateCompanyFlightRoute(EFlightSpecification iFlightSpec, bool iUseSpecifiedATCRoutingForFiling, string ATCRoute, string FMSId, string routeName, string routeKey, string routeRemarks, string SIDId, string STARId, bool shouldPersistSIDSTAR = false)
        {
            ECompanyFlightRoute lResult = null;

            if (iFlightSpec != null)
            {
                EFlightSpecification lSpec  = iFlightSpec as EFlightSpecification;

                // Unlike the custom route, which reuses the specification's destination
                // controller, every call here creates a new controller through the factory
                // locator, keyed by user, departure time and the two flight airports.
                var lFlightRouteController = FlightRouteControllerFactoryLocator.ControllerFactory.CreateFlightRouteController(lSpec.User, lSpec.DepartureTime, lSpec.DepartureAirport, lSpec.DestinationAirport);

                var lAtcRoute = ATCRoute;
                // SID and STAR are added here without checking whether the route text already
                // starts or ends with them, unlike in CreateCustomFlightRoute.
                if (!string.IsNullOrEmpty(SIDId))
                    lAtcRoute = $"{SIDId} {lAtcRoute}";
                if (!string.IsNullOrEmpty(STARId))
                    lAtcRoute = $"{lAtcRoute} {STARId}";

                // A missing runway is passed on as an empty identifier, so the SID/STAR
                // specification is built without a runway restriction for that end.
                string runway1Name = lSpec.DepartureRunway == null ? string.Empty : lSpec.DepartureRunway.Identifier;
                string runway2Name = lSpec.DestinationRunway == null ? string.Empty : lSpec.DestinationRunway.Identifier;

                IESIDSTARCalculationSpecification SIDSTARcalcSpecification = lSpec.GetSidStarCalculationSpecification(runway1Name, runway2Name);
                // Two feature switches from the user's configuration are copied onto the
                // specification before it is passed to CreateCompanyFlightRoute. The configuration
                // is fetched once for each switch.
                SIDSTARcalcSpecification.ShouldAddApproachEnrouteTransitionsToSTARList = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(lSpec.User).Features.AllowUsingEnrouteTransitionApproachesInsteadOfSTARsBool;
                SIDSTARcalcSpecification.ShouldAlwaysConnectApproachesToStars = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(lSpec.User).Features.ShouldAlwaysConnectApproachesToStarsBool;

                lResult = lFlightRouteController.CreateCompanyFlightRoute(lSpec.FlightRules, lAtcRoute, shouldPersistSIDSTAR, SIDSTARcalcSpecification);
                lResult.RouteName               = routeName;
                // RouteType and RouteVariant are derived from FMSId by the route's own methods,
                // and SetFMSId is called only after both are set. Keep this order if either step
                // changes.
                lResult.RouteType               = lResult.SetRouteType(FMSId);
                lResult.RouteVariant            = lResult.SetRouteVariant(FMSId);
                lResult.SetFMSId();
                lResult.RouteKey                = routeKey;
                lResult.RouteRemarks            = routeRemarks;
                lResult.RouteSource             = ERouteSource.CompanyRouteSource;
                lResult.FlightLevel             = lSpec.Flightlevel;

                UpdateAdditionalProcedureDistance(lSpec.User, lResult);

                // The flag is always stored on the route, but the informational route message is
                // added only when the flag is true.
                lResult.UseSpecifiedATCRoutingForFiling = iUseSpecifiedATCRoutingForFiling;
                if (iUseSpecifiedATCRoutingForFiling)
                {
                    lResult.RouteMessageAdd("Option <Use specified ATC ROUTING for Filing> ticked ON", RouteMessageType.INFORMATION, "UseSpecifiedATCRoutingForFiling");
                }
            }

            return lResult;
        }

        /// <summary>
        /// Compares the text with each ShortName using exact, case-sensitive Equals. For example,
        /// the ShortName of AutoRouteSource maps back to AutoRouteSource. Null or unmatched text
        /// falls back to CustomRouteSource.
        /// </summary>
        private static ERouteSource SetRouteSource(string routeSource)
        {
            if (routeSource == null)
                return ERouteSource.CustomRouteSource; // Default val

            if (routeSource.Equals(ERouteSource.AutoRouteSource.ShortName))
                return ERouteSource.AutoRouteSource;

            if (routeSource.Equals(ERouteSource.CustomAutoRouteSource.ShortName))
                return ERouteSource.CustomAutoRouteSource;

            if (routeSource.Equals(ERouteSource.CompanyRouteSource.ShortName))
                return ERouteSource.CompanyRouteSource;

            return ERouteSource.CustomRouteSource;
        }

        /// <summary>
        /// Validate route
        /// </summary>

        public static RouteValidationResult ValidateRoute(this EFlightRoute selectedRoute, bool iUseSpecifiedATCRoutingForFilingFromRouteSetting, EFlightSpecification iFlightSpec, IAirport iDepartureAirport, IAirport iDestinationAirport, bool allowNonValidRoute)
        {
            bool lIsValid = true;

            // This first ATC route is always built with the filing flag set to true, for the NAV
            // check. The NM check below rebuilds the route with the caller's own flag.
            string lATCValidateRoute = MNMFlightValidationManager.Instance().GetATCRoute(iFlightSpec, selectedRoute, true);
            // The route's own flight level is used when there is a route, otherwise the
            // specification's. The same value is reported in the result.
            int calculateFlightlevel = selectedRoute == null ? iFlightSpec.Flightlevel : selectedRoute.FlightLevel;

            Domain.ASInterfaces.LogicInterfaces.IValidationResult lNAVValidation = null;
            // A new NAV route validator and lookup service are created on every call. The flight
            // level is passed as invariant-culture text, so 350 becomes "350".
            lNAVValidation = new Business.Logic.Aviation.Route.RouteValidator(new global::NavLookup.NavLookupService(iFlightSpec.DepartureTime, iFlightSpec.User)).ValidateRoute(iFlightSpec.DepartureTime, iFlightSpec.User, calculateFlightlevel.ToString(System.Globalization.CultureInfo.InvariantCulture), iDepartureAirport.Identifier, iDestinationAirport.Identifier, lATCValidateRoute, true, null);
            // A null validation result, or an IsValid that is null or false, counts as invalid.
            lIsValid = lNAVValidation?.IsValid == true;
            EFlightValidationResult lNMValidation = null;
            bool isFlightSubjectToNMValidation = IsFlightSubjectToNMValidation(iFlightSpec);
            // NM validation runs only when non-valid routes are not allowed, the flight is subject
            // to NM validation, and the NAV check passed. Otherwise lNMValidation stays null and
            // the NAV verdict alone decides.
            if (!allowNonValidRoute && isFlightSubjectToNMValidation && lIsValid)
            {
                var newAtcRoute = MNMFlightValidationManager.Instance().GetATCRoute(iFlightSpec, selectedRoute, iUseSpecifiedATCRoutingForFilingFromRouteSetting);

                // Distance, time and flight rules for the NM check are read from selectedRoute,
                // while the flight level is the one worked out above.
                lNMValidation = MNMFlightValidationManager.Instance().ValidateFlight(iFlightSpec, calculateFlightlevel, iDepartureAirport, iDestinationAirport, iFlightSpec.DepartureTime, newAtcRoute, iFlightSpec.ATCItem18.ToString(), selectedRoute.RouteDistance, selectedRoute.RouteTime, selectedRoute.FlightRules, false, false);
                // When the NM check runs, its verdict replaces the NAV verdict in the result.
                lIsValid = lNMValidation.IsNMValid;
            }
            return new RouteValidationResult()
            {
                IsValid = lIsValid, Route = selectedRoute, NAVValidationResult = lNAVValidation, NMValidationResult = lNMValidation, FlightLevel = calculateFlightlevel
            };
        }

        /// <summary>
        /// Returns up to numberOfRoutes generated routes converted into EFlightRoute objects.
        /// Failures inside the try block (factory, request, service call or conversion) become
        /// Success=false with an error text instead of an exception, and routes converted before
        /// the failure are kept.
        /// </summary>
        public static DynamicRoutesResult GetAutoRoutes(int numberOfRoutes, ERouteSource routeSource, EFlightSpecification flightSpec, IAirport departureAirport, IAirport destinationAirport, IEFlightRules iFlightRules, int iSuggestedFlightLevel, string costOptimizationType, bool mustUseOTS, IESIDSTARCalculationSpecification sidStarCalculationSpecification, Dictionary<string, List<string>> noUseSids, Dictionary<string, List<string>> noUseStars, List<IPoint> viaPoints, List<IPoint> notViaPoints, List<string> avoidFIRList, List<string> avoidCountryList)
        {
            List<EFlightRoute> resultDynamicRoutes  = new List<EFlightRoute>();
            bool success                            = true;
            string errorCode                        = "";
            string errorText                        = "";
            int noConvertedRoutes                   = 0;
            DateTime genRouteServiceRequestTime     = DateTime.MinValue;
            DateTime genRouteServiceResponseTime    = DateTime.MinValue;

            try
            {
                IGenerateRouteService iGenRouteService = WebServices.WebServiceFactory.WebServiceFactoryContainer.WebServiceFactories.Resolve<IGenerateRouteServiceFactory>().GetGenerateRouteService();
                IEFlightATCItem18 atcItem18 = flightSpec.ATCItem18;
                // A null avoid list is filled from the user's configuration. An empty list is kept
                // as it is, so passing an empty list means nothing is avoided.
                if (avoidFIRList == null)
                {
                    avoidFIRList = GetAvoidFIRs(flightSpec.User);
                }

                if (avoidCountryList == null)
                {
                    avoidCountryList = GetAvoidCountries(flightSpec.User);
                }
                Request routeServiceRequest = CreateAutoRouteRequest(numberOfRoutes, flightSpec.User, flightSpec.Aircraft, departureAirport, destinationAirport, flightSpec.DepartureTime, costOptimizationType, mustUseOTS, iSuggestedFlightLevel, iFlightRules, flightSpec.ATCTypeOfFlight, flightSpec.TakeOffMassLimit, atcItem18, viaPoints, notViaPoints, avoidFIRList, avoidCountryList);

                // The two timestamps surround only the remote call. Their difference is the
                // duration written to the info log below.
                genRouteServiceRequestTime = DateTime.Now;
                // Perform Dynamic-Route call
                Response routeServiceResponse = iGenRouteService.GetRoutes(routeServiceRequest);
                genRouteServiceResponseTime = DateTime.Now;

                // Handle result
                if (routeServiceResponse != null)
                {
                    if (routeServiceResponse.Routes != null)
                    {
                        // Null routes, and routes the conversion rejects by returning null, are
                        // skipped. noConvertedRoutes counts only the routes that were added.
                        foreach (var route in routeServiceResponse.Routes)
                        {
                            if (route != null)
                            {
                                var newRoute = ConvertAutoRouteToFlightRoute(flightSpec, departureAirport, destinationAirport, iFlightRules, iSuggestedFlightLevel, route, routeSource, sidStarCalculationSpecification, noUseSids, noUseStars);

                                if(newRoute != null)
                                {
                                    resultDynamicRoutes.Add(newRoute);
                                    noConvertedRoutes++;
                                }
                            }
                        }
                    }

                    // A non-empty error message from the service marks the whole call as failed,
                    // even when routes were converted. Those routes are still returned in
                    // DynamicRoutes.
                    if (!string.IsNullOrEmpty(routeServiceResponse.ErrorMessage))
                    {
                        success = false;
                        errorCode = "Unknown error code";
                        errorText = routeServiceResponse.ErrorMessage;
                    }
                }
                else
                {
                    success = false;
                    errorCode = "Unknown error code";
                    errorText = "Unknown error";
                }
            }
            catch (Exception ex)
            {
                success = false;
                errorCode = "Unknown error code";
                errorText = $"Exception: {ex.Message}";
            }

            DynamicRoutesResult routesResult = new DynamicRoutesResult() { DynamicRoutes = resultDynamicRoutes, Success = success, ErrorCode = errorCode, ErrorText = errorText };
            if (!routesResult.Success)
            {
                // On failure the end time is taken again here, so the logged duration runs up to
                // the failure handling rather than to the response.
                genRouteServiceResponseTime = DateTime.Now;
                ASLogManager.Instance.GetLogger(typeof(FlightRouteExtensionMethods)).WarningFormat("GetAutoRoutes with ERROR: {0} - {1}", routesResult.ErrorCode, routesResult.ErrorText);
            }

            // Placeholder {1} is the number of converted routes, {0} the seconds taken, and {2}
            // the number of routes requested.
            ASLogManager.Instance.GetLogger(typeof(FlightRouteExtensionMethods)).InfoFormat("GetAutoRoutes - Used time to get {1} routes {0}s - Expected max {2} routes ", genRouteServiceResponseTime.Subtract(genRouteServiceRequestTime).TotalSeconds, noConvertedRoutes, numberOfRoutes);

            return routesResult;
        }

        public static EFlightRoute GetFirstStandardAlternateRoute(SpecificRouteType iRouteTypeFor, bool iUseSpecifiedATCRoutingForFilingFromRouteSetting, EFlightSpecification iFlightSpec, string iRouteTo, IAirport iDepartureAirport, IAirport iDestinationAirport, MRouteManager iRouteManager, IUserSettings iUserSettings, IFlightCalculator iFlightCalculator, IESIDSTARCalculationSpecification sidStarCalculationSpecification, Dictionary<string, List<string>> noUseSids, Dictionary<string, List<string>> noUseStars, List<IPoint> viaPoints, List<IPoint> notViaPoints)
        {
            EFlightRoute result = null;
            try
            {
                IEFlightRules lFlightRules = EFlightRule.GetFlightRules(iRouteTypeFor, iFlightSpec);

                // Only the first company route is used. The loop breaks after one pass, and result
                // stays null when the route manager returns no routes.
                foreach (EFlightRoute route in iRouteManager.GetCompanyRoutes(iFlightSpec.Aircraft, iFlightSpec.DepartureTime, iDepartureAirport, iDestinationAirport, lFlightRules, iRouteTo, sidStarCalculationSpecification, noUseSids, noUseStars))
                {
                    // The route's own flight level is made to override, and the route is tagged
                    // with the leg type that the leg helpers and UpdateRouteWithMissedApproach
                    // rely on.
                    route.RouteFlightLevelOverrides = true;
                    route.SpecificRuteType = iRouteTypeFor;
                    if (route.FlightRules != null)
                    {
                        // The speed is the aircraft's cruise speed at the route's own flight
                        // level.
                        route.FlightRules.Speed = iFlightSpec.Aircraft.GetCruiseSpeed(route.FlightLevel);
                    }
                    
                    result = route;
                    break;
                }

                // SetResolvedRoute returns true both when it resolves the route now and when the
                // route already carries a resolved ATC route. It returns false for a null route,
                // so a missing company route skips this block.
                IATCRouteResolverResult lResolveRoute = new ATCRouteResolverResult();
                if (SetResolvedRoute(iFlightSpec.DepartureTime, iFlightSpec.User, result, ref lResolveRoute))
                {
                    var lResult = result.GetCompleteRoutePath();
                    // The distance is the accumulated distance at the last point of the complete
                    // path, stored in nautical miles.
                    result.RouteDistance = ASLength.Create(new NauticalMile(), lResult.Last().Distance_accumulated);
                }
            }
            catch (Exception )
            {
                throw;
            }
            return result;
        }

        /// <summary>
        /// Collects company routes and, under some settings, up to five generated routes, and lets
        /// FindCheapestRoute pick one. The pick, the invalid routes seen on the way and the
        /// generation outcome are returned together.
        /// </summary>
        public static CheapestRouteResult GetCheapestRoute(SpecificRouteType iRouteTypeFor, TypeOfUseRouteFromSettings iRouteFromType, bool iUseSpecifiedATCRoutingForFilingFromRouteSetting, EFlightSpecification iFlightSpec, string iRouteTo, IAirport iDepartureAirport, IAirport iDestinationAirport, MRouteManager iRouteManager, IUserSettings iUserSettings, IFlightCalculator iFlightCalculator, TypeOfRouteUploadSettings iRouteUploadType, IESIDSTARCalculationSpecification sidStarCalculationSpecification, Dictionary<string, List<string>> noUseSids, Dictionary<string, List<string>> noUseStars, List<IPoint> viaPoints, List<IPoint> notViaPoints)
        {
            EFlightRoute result = null;
            List<RouteValidationResult> listOfNonValidRoutes = new List<RouteValidationResult>();
            DynamicRoutesResult dynamicGenerationResult = null;

            try
            {
                // Get company Routes
                IEFlightRules lFlightRules = EFlightRule.GetFlightRules(iRouteTypeFor, iFlightSpec);
                List<EFlightRoute> listOfCompanyRoutes = iRouteManager.GetCompanyRoutes(iFlightSpec.Aircraft, iFlightSpec.DepartureTime, iDepartureAirport, iDestinationAirport, lFlightRules, iRouteTo, sidStarCalculationSpecification, noUseSids, noUseStars);
                
                // Each company route gets the aircraft's cruise speed at its own flight level, and
                // its flight level is set to override.
                foreach (EFlightRoute route in listOfCompanyRoutes)
                {
                    if (route.FlightRules != null)
                    {
                        route.FlightRules.Speed = iFlightSpec.Aircraft.GetCruiseSpeed(route.FlightLevel);
                    }

                    route.RouteFlightLevelOverrides = true;
                }

                // Get DynamicPlan routes
                List<EFlightRoute> listOfDynamicPlanRoutes = new List<EFlightRoute>();

                // Generated routes are requested in two cases. The first is setting
                // CompanyRouteAndOTS with iRouteTo exactly "Y". The second is setting Company with
                // no company routes found, so a Company setting with at least one company route
                // never calls the service.
                if ((iRouteFromType.Equals(TypeOfUseRouteFromSettings.CompanyRouteAndOTS) && iRouteTo.Equals("Y")) || (iRouteFromType.Equals(TypeOfUseRouteFromSettings.Company) && listOfCompanyRoutes.Count == 0))
                {
                    string optimizationType = DISTANCE_OPTIMIZATION;
                    if (iUserSettings.IsCALVELIA == true)
                    {
                        optimizationType = CALVELIA_OPTIMIZATION;
                    }

                    bool mustUseOTS = false;
                    List<string> avoidFIRList = GetAvoidFIRs(iFlightSpec.User);
                    List<string> avoidCountryList = GetAvoidCountries(iFlightSpec.User);
                    // The flight level sent as the maximum cruise level depends on the leg; see
                    // GetSuggestedFlightLevel.
                    int MaxCruiseFlightLevel = GetSuggestedFlightLevel(iRouteTypeFor, iFlightSpec);
                    // Five routes are requested and tagged as AutoRouteSource. The avoid lists
                    // were read from configuration just above.
                    dynamicGenerationResult = GetAutoRoutes(5, ERouteSource.AutoRouteSource, iFlightSpec, iDepartureAirport, iDestinationAirport, lFlightRules, MaxCruiseFlightLevel, optimizationType, mustUseOTS, sidStarCalculationSpecification, noUseSids, noUseStars, viaPoints, notViaPoints, avoidFIRList, avoidCountryList);

                    // When generation fails, no generated routes take part, but the failure is
                    // still returned in DynamicRouteGenerationResult for the caller to show.
                    if (dynamicGenerationResult.Success)
                    {
                        foreach (EFlightRoute route in dynamicGenerationResult.DynamicRoutes)
                        {
                            route.RouteFlightLevelOverrides = true;
                            listOfDynamicPlanRoutes.Add(route);
                        }
                    }
                }

                // Both lists go to FindCheapestRoute. It fills listOfNonValidRoutes with every
                // invalid route it validated on the way.
                result = FindCheapestRoute(iRouteTypeFor, iRouteUploadType, iUseSpecifiedATCRoutingForFilingFromRouteSetting, iFlightSpec, iDepartureAirport, iDestinationAirport, listOfCompanyRoutes, listOfDynamicPlanRoutes, iUserSettings, iFlightCalculator, out listOfNonValidRoutes);
                
                // SpecificRuteType is set before the call because UpdateRouteWithMissedApproach
                // chooses its work based on it. A null pick or a disabled flag leaves the route
                // unchanged.
                if (result != null && sidStarCalculationSpecification.ShouldUseMissedApproachForAlternateRoutes)
                {
                    result.SpecificRuteType = iRouteTypeFor;
                    UpdateRouteWithMissedApproach(iFlightSpec, result, sidStarCalculationSpecification.ShouldUseMissedApproachForAlternateRoutes);
                }
            }
            catch (ASFlightErrorCalculationException e)
            {
                // Calculation errors are logged and rethrown unchanged, so callers can still catch
                // that specific exception type.
                ASLogManager.Instance.GetLogger(typeof(FlightRouteExtensionMethods)).CriticalError("GetCheapestRoute", e);
                throw;
            }
            catch (Exception ex)
            {
                // Any other error is logged and replaced by a plain Exception that carries the
                // route type, the city pair and the original message. The original exception is
                // not attached as an inner exception.
                string lMessage = "Error occurred while selecting route of type " + iRouteTypeFor + " for citypair <" + iDepartureAirport.Identifier + "-" + iDestinationAirport.Identifier + "> - Error: " + ex.Message;
                ASLogManager.Instance.GetLogger(typeof(FlightRouteExtensionMethods)).CriticalError(lMessage, ex);
                throw new Exception(lMessage);
            }

            return new CheapestRouteResult() { CheapestRoute = result, NonValidRouteValidationResults = listOfNonValidRoutes, DynamicRouteGenerationResult = dynamicGenerationResult };
        }

        /// <summary>
        /// Maps the leg to the flight level it uses: DestinationRoute reads FlightlevelAlt1,
        /// DestinationAlternateRoute reads FlightlevelAlt2, and every other type, including
        /// DepartureRoute, reads Flightlevel.
        /// </summary>
        private static int GetSuggestedFlightLevel(SpecificRouteType iRouteType, EFlightSpecification iFlightSpec)
        {
            int result = iFlightSpec.Flightlevel;

            if(iRouteType == SpecificRouteType.DepartureRoute)
            {
                result = iFlightSpec.Flightlevel;
            }

            if (iRouteType == SpecificRouteType.DestinationRoute)
            {
                result = iFlightSpec.FlightlevelAlt1;
            }

            if (iRouteType == SpecificRouteType.DestinationAlternateRoute)
            {
                result = iFlightSpec.FlightlevelAlt2;
            }

            return result;
        }

        /// <summary>
        /// Passed to CompareRoutesOld as its error callback. Whenever it is invoked it throws
        /// NotImplementedException.
        /// </summary>
        private static void OnRouteCompareException(ASException obj)
        {
            throw new NotImplementedException("OnRouteCompare: Unknown error!");
        }

        /// <summary>
        /// Passed to CompareRoutesOld as its completion callback. It does nothing with the id.
        /// </summary>
        private static void OnRouteCompareCompleted(Guid guid)
        {

        }

        /// <summary>
        /// For a leg to an alternate, finds a missed approach at the airport where that leg starts
        /// and inserts it as the leg's departure procedure through the matching alternate
        /// controller. Legs of other types, a disabled flag, or no missed approach found leave the
        /// route untouched.
        /// </summary>
        public static void UpdateRouteWithMissedApproach(this IEFlightSpecification iFlightSpec, EFlightRoute route, bool shouldUseMissedApproachForAlternateRoutes)
        {
            if (iFlightSpec == null || route == null)
            {
                return;
            }

            EFlightSpecification lFlightSpec = iFlightSpec as EFlightSpecification;
            bool updateProcedure = false;
            MissedApproachWrapper missedApproach = null;

            if (shouldUseMissedApproachForAlternateRoutes)
            {
                if (route.SpecificRuteType == SpecificRouteType.DestinationRoute || route.SpecificRuteType == SpecificRouteType.DestinationAlternateRoute)
                {
                    // The approach flown on the previous leg decides the missed approach. That leg
                    // is normally the main flight route, but for the destination-alternate leg in
                    // NONJAR mode with an ALT1 route it is the ALT1 route.
                    var compareRoute = lFlightSpec.FlightRoute;
                    if (route.SpecificRuteType == SpecificRouteType.DestinationAlternateRoute && lFlightSpec.UseNONJARCalculation && lFlightSpec.ALT1Route != null)
                    {
                        compareRoute = lFlightSpec.ALT1Route;
                    }

                    if (compareRoute != null)
                    {
                        // With no approach on the previous leg, the best single missed approach is
                        // chosen by runway and length. Otherwise the missed approach with the same
                        // identifier as that approach is used.
                        if (compareRoute.Approach == null)
                        {
                            missedApproach = GetSingleMissedApproach(lFlightSpec, route);
                        }
                        else
                        {
                            missedApproach = GetSpecificMissedApproach(lFlightSpec, route, compareRoute.Approach.Identifier);
                        }

                        if (missedApproach != null)
                        {
                            updateProcedure = true;
                        }
                    }
                }

            }

            // DestinationRoute legs are updated through the ALT1 controller and
            // DestinationAlternateRoute legs through the ALT2 controller. In both cases the source
            // is marked FlightPlan.
            if (updateProcedure)
            {
                if (route.SpecificRuteType == SpecificRouteType.DestinationRoute)
                {
                    lFlightSpec.ALT1FlightRouteController.UpdateATCRouteItemsWithDepartureProcedure(route, missedApproach, new SidStarSource(ProcedureSourceType.FlightPlan));
                }

                if (route.SpecificRuteType == SpecificRouteType.DestinationAlternateRoute)
                {
                    lFlightSpec.ALT2FlightRouteController.UpdateATCRouteItemsWithDepartureProcedure(route, missedApproach, new SidStarSource(ProcedureSourceType.FlightPlan));
                }
            }
        }

        public static MissedApproachWrapper GetSingleMissedApproach(IEFlightSpecification flightSpec, EFlightRoute alternateRoute)
        {
            MissedApproachWrapper result = null;
            List<MissedApproachWrapper> mapList = GetAllMissedApproaches(flightSpec, alternateRoute).ToList();

            if (mapList.Any())
            {
                // The runway is the one where this leg departs (see DepartureRunway), which is
                // where a missed approach begins.
                ERunway runway = DepartureRunway(flightSpec, alternateRoute.SpecificRuteType);
                string departureRunwayIdentifier = runway == null ? string.Empty : runway.Identifier;

                // The list is narrowed to that runway only when a runway is known. If nothing
                // matches, the result is null.
                if (!string.IsNullOrEmpty(departureRunwayIdentifier))
                {
                    mapList = mapList.Where(map => map.RunwayIdentifier == departureRunwayIdentifier).ToList();
                }

                // Follows the specification's SID/STAR option. With the shortest option the missed
                // approach with the smallest Distance is chosen, otherwise the one with the
                // largest.
                if (flightSpec.SIDSTARCalculationOptions.UseShortestSIDSTAR)
                {
                    result = mapList.OrderBy(map => map.Distance).FirstOrDefault();
                }
                else
                {
                    result = mapList.OrderByDescending(map => map.Distance).FirstOrDefault();
                }
            }
            return result;
        }

        public static MissedApproachWrapper GetSpecificMissedApproach(this IEFlightSpecification iFlightSpec, EFlightRoute alternateRoute, string destinationRouteApproachIdentifier)
        {
            MissedApproachWrapper lResult = null;
            List<MissedApproachWrapper> lMapList = GetAllMissedApproaches(iFlightSpec, alternateRoute).ToList();
            if (lMapList.Any())
            {
                // Needs an exact identifier match. The first match in list order is returned, or
                // null if there is none.
                lResult = lMapList.FirstOrDefault(map => map.Identifier == destinationRouteApproachIdentifier);
            }
            return lResult;
        }

        public static IEnumerable<MissedApproachWrapper> GetAllMissedApproaches(this IEFlightSpecification iFlightSpec, EFlightRoute selectedRoute)
        {
            // A null specification or route gives an empty sequence rather than null, so callers
            // can call ToList and Any on the result directly.
            if (iFlightSpec == null || selectedRoute == null)
            {
                return new List<MissedApproachWrapper>();
            }

            EFlightSpecification lFlightSpec                    = iFlightSpec as EFlightSpecification;
            NavigationManager lManager                          = NavigationDataManagerAccessor.Instance(lFlightSpec.DepartureTime, false);
            NavigationHandler lNavigationHandler                = lManager.NavigationHandler;
            ERunway lDepartureRunway                            = DepartureRunway(lFlightSpec, selectedRoute.SpecificRuteType);
            var departureRunwayIdentifier                       = lDepartureRunway == null ? string.Empty : lDepartureRunway.Identifier;
            ERunway lDestinationRunway                          = DestinationRunway(lFlightSpec, selectedRoute.SpecificRuteType);
            var destinationRunwayIdentifier                     = lDestinationRunway == null ? string.Empty : lDestinationRunway.Identifier;
            // The SID/STAR specification is built from this leg's runway pair, and the no-use SID
            // and STAR lists are read for this leg's airports.
            IESIDSTARCalculationSpecification sidStarCalcSpec   = lFlightSpec.GetSidStarCalculationSpecification(departureRunwayIdentifier, destinationRunwayIdentifier);
            IAirport departureAirport                           = DepartureAirport(lFlightSpec, selectedRoute.SpecificRuteType);
            var noUseSidDict                                    = GetNoUseSidsForAirport(lFlightSpec.User, departureAirport.Identifier);
            IAirport destinationAirport                         = DestinationAirport(lFlightSpec, selectedRoute.SpecificRuteType);
            var noUseStarDict                                   = GetNoUseStarsForAirport(lFlightSpec.User, destinationAirport.Identifier);

            // These two settings are forced on the specification just built, so the converted
            // route links approaches to STARs and approaches are not mixed into the STAR list.
            // This gives AllMissedApproaches a path to work from.
            if(sidStarCalcSpec != null)
            {
                sidStarCalcSpec.ShouldAddApproachEnrouteTransitionsToSTARList = false;  //<--Dont add approaches to star list
                sidStarCalcSpec.ShouldAlwaysConnectApproachesToStars = true;                  //<--Always connect approaches to stars should be enabled to always have a path
            }

            // Converts the flight route into a navigation-database route using this leg's
            // exclusions. AllMissedApproaches below reads its missed approaches from this route.
            SelnoTix.NavigationDatabase.Route.Route route     = NewNavConversionMethods.ConvertRoute(lManager, selectedRoute, noUseSidDict, noUseStarDict, sidStarCalcSpec, false);

            // The procedure key pairs this leg's departure airport with the route's own
            // destination airport. The null-conditional lets a missing destination reach
            // GetProcedureSpecifierkey as null.
            var procedureSpecifierKey                           = lNavigationHandler.GetProcedureSpecifierkey(departureAirport.Identifier, selectedRoute.DestinationAirport?.Airport?.Identifier);

            return lNavigationHandler.GetProcedureSpecifier(procedureSpecifierKey).AllMissedApproaches(route);
        }

        /// <summary>
        /// Gives the runway where a leg starts: the departure runway for DepartureRoute,
        /// DCTDepartureRoute and BADA; the destination runway for DestinationRoute; and for
        /// DestinationAlternateRoute the ALT1 runway in NONJAR mode with ALT1 set, otherwise the
        /// destination runway. Unlisted types and non-EFlightSpecification inputs give null.
        /// </summary>
        public static ERunway DepartureRunway(IEFlightSpecification flightSpec, SpecificRouteType specificRouteType)
        {
            ERunway result = null;
            EFlightSpecification rActualSpec = flightSpec as EFlightSpecification;
            if (rActualSpec == null)
            {
                ASLogManager.Instance.GetLogger(typeof(FlightRouteExtensionMethods)).Debug("FlightSpecification is null or not of type EFlightSpecification");
                return result;
            }

            switch (specificRouteType)
            {
                case SpecificRouteType.DepartureRoute:
                case SpecificRouteType.DCTDepartureRoute:
                case SpecificRouteType.BADA:
                    result = rActualSpec.DepartureRunway;
                    break;

                case SpecificRouteType.DestinationRoute:
                    result = rActualSpec.DestinationRunway;
                    break;

                case SpecificRouteType.DestinationAlternateRoute:
                    if (flightSpec.UseNONJARCalculation && flightSpec.ALT1 != null)
                    {
                        result = rActualSpec.ALT1Runway;
                    }
                    else
                    {
                        result = rActualSpec.DestinationRunway;
                    }
                    break;
            }

            return result;
        }

        /// <summary>
        /// Gives the runway where a leg ends: the destination runway for DepartureRoute and
        /// DCTDepartureRoute, ALT1Runway for DestinationRoute, ALT2Runway for
        /// DestinationAlternateRoute and DALTRunway for BADA. Unlisted types or a
        /// non-EFlightSpecification input give null.
        /// </summary>
        public static ERunway DestinationRunway(IEFlightSpecification flightSpec, SpecificRouteType specificRouteType)
        {
            ERunway result = null;
            EFlightSpecification rActualSpec = flightSpec as EFlightSpecification;
            if (rActualSpec == null)
            {
                ASLogManager.Instance.GetLogger(typeof(FlightRouteExtensionMethods)).Debug("FlightSpecification is null or not of type EFlightSpecification");
                return result;
            }

            switch (specificRouteType)
            {
                case SpecificRouteType.DCTDepartureRoute:
                case SpecificRouteType.DepartureRoute:
                    result = rActualSpec.DestinationRunway;
                    break;

                case SpecificRouteType.DestinationRoute:
                    result = rActualSpec.ALT1Runway;
                    break;

                case SpecificRouteType.DestinationAlternateRoute:
                    result = rActualSpec.ALT2Runway;
                    break;

                case SpecificRouteType.BADA:
                    result = rActualSpec.DALTRunway;
                    break;
            }

            return result;
        }

        /// <summary
        /// Sets <paramref name="runway"/> on the flightSpec that is associciated with the <paramref name="specificRouteType"/>
        /// </summary
        public static void SetDepartureRunway(this EFlightSpecification flightSpec, SpecificRouteType specificRouteType, ERunway runway)
        {
            // Writes to the same property that DepartureRunway reads for each leg type, including
            // the NONJAR rule that sends DestinationAlternateRoute to ALT1Runway when ALT1 is set.
            // Unlisted types change nothing.
            if (flightSpec == null)
                return;
            switch (specificRouteType)
            {
                case SpecificRouteType.DepartureRoute:
                case SpecificRouteType.DCTDepartureRoute:
                case SpecificRouteType.BADA:
                    flightSpec.DepartureRunway = runway;
                    break;

                case SpecificRouteType.DestinationRoute:
                    flightSpec.DestinationRunway = runway;
                    break;

                case SpecificRouteType.DestinationAlternateRoute:
                    if (flightSpec.UseNONJARCalculation && flightSpec.ALT1 != null)
                    {
                        flightSpec.ALT1Runway = runway;
                    }
                    else
                    {
                        flightSpec.DestinationRunway = runway;
                    }
                    break;
            }
        }

        /// <summary
        /// Sets <paramref name="runway"/> on the flightSpec that is associciated with the <paramref name="specificRouteType"/>
        /// </summary
        public static void SetDestinationRunway(this EFlightSpecification flightSpec, SpecificRouteType specificRouteType, ERunway runway)
        {
            // Writes to the same property that DestinationRunway reads for each leg type. Unlisted
            // types change nothing.
            if (flightSpec == null)
                return;
            switch (specificRouteType)
            {
                case SpecificRouteType.DepartureRoute:
                case SpecificRouteType.DCTDepartureRoute:
                    flightSpec.DestinationRunway = runway;
                    break;

                case SpecificRouteType.DestinationRoute:
                    flightSpec.ALT1Runway = runway;
                    break;

                case SpecificRouteType.DestinationAlternateRoute:
                    flightSpec.ALT2Runway = runway;
                    break;

                case SpecificRouteType.BADA:
                    flightSpec.DALTRunway = runway;
                    break;
            }
        }

        /// <summary>
        /// Same leg mapping as DepartureRunway, applied to airports. Unlike the runway helpers
        /// there is no null check on flightSpec, and unlisted types give null.
        /// </summary>
        public static IAirport DepartureAirport(EFlightSpecification flightSpec, SpecificRouteType specificRouteType)
        {
            IAirport lResult = null;
            switch (specificRouteType)
            {
                case SpecificRouteType.DepartureRoute:
                case SpecificRouteType.DCTDepartureRoute:
                case SpecificRouteType.BADA:
                    lResult = flightSpec.DepartureAirport;
                    break;

                case SpecificRouteType.DestinationRoute:
                    lResult = flightSpec.DestinationAirport;
                    break;

                case SpecificRouteType.DestinationAlternateRoute:
                    if (flightSpec.UseNONJARCalculation && flightSpec.ALT1 != null)
                    {
                        lResult = flightSpec.ALT1;
                    }
                    else
                    {
                        lResult = flightSpec.DestinationAirport;
                    }
                    break;
            }
            return lResult;
        }

        /// <summary>
        /// Leg end airport: destination for DepartureRoute, ALT1 for DestinationRoute, ALT2 for
        /// DestinationAlternateRoute, DALT for BADA and PDPEnrouteAlternateAirport for
        /// DCTDepartureRoute. For DCTDepartureRoute this airport differs from the runway that
        /// DestinationRunway returns.
        /// </summary>
        public static IAirport DestinationAirport(EFlightSpecification flightSpec, SpecificRouteType specificRouteType)
        {
            IAirport result = null;
            switch (specificRouteType)
            {
                case SpecificRouteType.DepartureRoute:
                    result = flightSpec.DestinationAirport;
                    break;

                case SpecificRouteType.DestinationRoute:
                    result = flightSpec.ALT1;
                    break;

                case SpecificRouteType.DestinationAlternateRoute:
                    result = flightSpec.ALT2;
                    break;

                case SpecificRouteType.BADA:
                    result = flightSpec.DALT;
                    break;

                case SpecificRouteType.DCTDepartureRoute:
                    result = flightSpec.PDPEnrouteAlternateAirport;
                    break;
            }
            return result;
        }

        #endregion
        #region Helper methods

        public static Dictionary<string, List<string>> GetNoUseSidsForAirport(this IUser user, string airportIcaoCode)
        {
            // A null user or empty airport code gives an empty dictionary instead of calling the
            // availability manager. The dictionary maps runway to excluded procedure identifiers.
            if (user == null || string.IsNullOrEmpty(airportIcaoCode))
            {
                return new Dictionary<string, List<string>>();
            }
            return Mediator.MSIDSTARAvailabilityManager.GetNoUseSids(user, airportIcaoCode);
        }

        public static Dictionary<string, List<string>> GetNoUseStarsForAirport(this IUser user, string airportIcaoCode)
        {
            if(user == null || string.IsNullOrEmpty(airportIcaoCode))
            {
                return new Dictionary<string, List<string>>();
            }
            return Mediator.MSIDSTARAvailabilityManager.GetNoUseStars(user, airportIcaoCode);
        }

        public static SidStarSource GetSIDSource(ISidStarWrapper sid, string sidSource)
        {
            // With no source text, the source is Database when a SID exists and Unknown when it
            // does not.
            if (string.IsNullOrEmpty(sidSource))
            {
                if (sid == null)
                {
                    return new SidStarSource(ProcedureSourceType.Unknown);
                }

                return new SidStarSource(ProcedureSourceType.Database);
            }

            ProcedureSourceType lSource;

            // Parsing ignores case, so "database" parses as Database. Enum.TryParse also accepts
            // numeric text. Text that does not parse throws.
            if (!Enum.TryParse(sidSource, true, out lSource))
                throw new Exception("The SID source type: " + sidSource + " is unknown");

            return new SidStarSource(lSource);
        }

        public static ISidStarWrapper GetSID(IAirport departureAirport, DateTime departureTime, EFlightRoute route, string sidId, string runwayIdentifier)
        {
            if (departureAirport == null)
            {
                return null;
            }

            var airportIdent = departureAirport.Identifier;
            // A departure time of DateTime.MinValue or earlier selects navigation data for the
            // current UTC time.
            var sidList = NavigationDataManagerAccessor.Instance(departureTime > DateTime.MinValue ? departureTime : DateTime.UtcNow, true).Repository.GetSIDListForAirport(airportIdent);
            if (sidList == null || !sidList.Any())
            {
                return null;
            }
            // Iterate through the route and determine if ATC route starts with SID and if not, just find most appropriate SID to use
            if (DoesRouteStartWithSid(route, sidId))
            {
                return GetSIDFromRouteThatStartsWithSid(sidList, route, sidId, runwayIdentifier);
            }

            return GetSIDFromRouteThatDoesNotStartWithSid(sidList, route, sidId, runwayIdentifier);
        }

        private static ISidStarWrapper GetSIDFromRouteThatDoesNotStartWithSid(IEnumerable<ESIDSTAR> sidList, EFlightRoute route, string sidId, string runwayIdentifier)
        {
            // Get the first enroute point in ATC route
            var lastPointIdent = GetFirstRoutePointId(route);

            var sidStarWrapperList = new List<ISidStarWrapper>();

            // Loop through result list
            foreach (var sid in sidList)
            {
                // Each SID connection that matches the runway (any connection when no runway is
                // given) adds that SID's wrappers again. This can repeat a wrapper, but
                // GetOrderedSidList keeps only the top one, so the pick is the same.
                foreach (IRunway rc in sid.RunwayConnections)
                {
                    // if runway is null or the runway is equal to actual spec
                    if (string.IsNullOrEmpty(runwayIdentifier) || rc.Identifier == runwayIdentifier)
                    {
                        var wrapperList = GetSidStarWrapperList(sid, runwayIdentifier, lastPointIdent).ToList();
                        sidStarWrapperList.AddRange(wrapperList);
                    }
                }
            }
            return GetOrderedSidList(sidStarWrapperList, sidId);
        }

        private static ISidStarWrapper GetSIDFromRouteThatStartsWithSid(IEnumerable<ESIDSTAR> sidList, EFlightRoute route, string sidId, string runwayIdentifier)
        {
            if (route == null || route.ATCRouteItems == null || !route.ATCRouteItems.Any())
            {
                return null;
            }
            // Get the first enroute point in ATC route
            var lastPointIdent = GetFirstRoutePointId(route);
            
            // Checks again that the first non-DCT item is the SID. If it is not, no SID is chosen
            // on this path.
            if (lastPointIdent != sidId) // if the most distant point in navigation database is not equal to first waypoint in SID
                return null;

            // Get the second point in ATC route (if it is a SID)
            string lastPointIdent2 = null;
            // The point after the SID is the first non-DCT item once the first item is skipped.
            // For route items "ABC1A DCT XYZ", sidId is "ABC1A" and the second point is "XYZ".
            var atcItem = route.ATCRouteItems.Count() >= 2 ? route.ATCRouteItems.Skip(1).FirstOrDefault(i => i.ItemName != EFlightRoute.DCTString) : null;
            lastPointIdent2 = atcItem == null ? string.Empty : atcItem.ItemName;

            var sidStarWrapperList = new List<ISidStarWrapper>();

            foreach (var sid in sidList)
            {
                foreach (IRunway rc in sid.RunwayConnections)
                {
                    // if runway is null or the runway is equal to actual spec
                    if (string.IsNullOrEmpty(runwayIdentifier) || rc.Identifier == runwayIdentifier)
                    {
                        // A SID path is matched first on the point after the SID. If no path
                        // contains it, the SID identifier itself is tried, since it may also name
                        // a point on a path.
                        var wrapperList = GetSidStarWrapperList(sid, runwayIdentifier, lastPointIdent2).ToList();;
                        if (wrapperList == null || !wrapperList.Any())
                        {
                            wrapperList = GetSidStarWrapperList(sid, runwayIdentifier, lastPointIdent).ToList(); ;
                        }
                        sidStarWrapperList.AddRange(wrapperList);
                    }
                }
            }

            return GetOrderedSidList(sidStarWrapperList, sidId);
        }

        /// <summary>
        /// Wrappers with the requested identifier win, and among them the one with the largest
        /// Distance. With no identifier match, the longest wrapper of any identifier is returned.
        /// An empty list gives null.
        /// </summary>
        private static ISidStarWrapper GetOrderedSidList(List<ISidStarWrapper> sidStarWrapperList, string sidId)
        {
            if (sidStarWrapperList == null || !sidStarWrapperList.Any())
            {
                return null;
            }

            if (sidStarWrapperList.Any(s => s.Identifier == sidId))
            {
                return sidStarWrapperList.Where(s => s.Identifier == sidId).OrderByDescending(s => s.Distance).FirstOrDefault();
            }
            return sidStarWrapperList.OrderByDescending(s => s.Distance).FirstOrDefault();
        }

        private static bool DoesRouteStartWithSid(EFlightRoute route, string sidId)
        {
            // For an empty or null route the first point is an empty string, so an empty sidId
            // counts as a match. The starts-with branch then returns null for that empty route.
            return GetFirstRoutePointId(route) == sidId;
        }

        /// <summary>
        /// DCT entries are skipped, so "DCT ABC" gives "ABC". An empty string is returned for a
        /// null route, an empty route, or a route made only of DCT items.
        /// </summary>
        private static string GetFirstRoutePointId(EFlightRoute route)
        {
            if (route == null || route.ATCRouteItems == null || !route.ATCRouteItems.Any())
            {
                return string.Empty;
            }
            var firstPoint = route.ATCRouteItems.FirstOrDefault(i => i.ItemName != EFlightRoute.DCTString);
            if (firstPoint != null)
            {
                return firstPoint.ItemName;
            }

            return string.Empty;
        }

        public static SidStarSource GetSTARSource(ISidStarWrapper star, string starSource)
        {
            // Same rules as GetSIDSource: no text gives Database or Unknown depending on whether a
            // STAR exists, text is parsed case-insensitively, and unparsable text throws.
            if (string.IsNullOrEmpty(starSource))
            {
                if (star == null)
                {
                    return new SidStarSource(ProcedureSourceType.Unknown);
                }

                return new SidStarSource(ProcedureSourceType.Database);
            }

            ProcedureSourceType lSource;

            if (!Enum.TryParse(starSource, true, out lSource))
                throw new Exception("The STAR source type: " + starSource + " is unknown");

            return new SidStarSource(lSource);
        }

        public static ISidStarWrapper GetSTAR(IAirport destinationAirport, DateTime arrivalTime, EFlightRoute route, string starId, string runwayIdentifier)
        {
            if (destinationAirport == null)
            {
                return null;
            }

            var destAirportIdent = destinationAirport.Identifier;
            
            // Null entries and approaches are removed, and when a starId is given only STARs with
            // exactly that identifier remain. So a named STAR that is missing for the airport
            // makes the method return null.
            var starList = NavigationDataManagerAccessor.Instance(arrivalTime > DateTime.MinValue ? arrivalTime : DateTime.UtcNow, true).Repository.GetSTARListForAirport(destAirportIdent).Where(s => s != null && s.Type != ESIDSTAR.SIDSTARType.Approach && (string.IsNullOrEmpty(starId) || s.Identifier == starId));
            if (starList == null || !starList.Any())
            {
                return null;
            }

            // Mirrors GetSID: it looks at whether the last non-DCT route item is the STAR
            // identifier.
            if (DoesRouteEndWithStar(route, starId))
            {
                return GetSTARFromRouteThatEndsWithStar(starList, route, starId, runwayIdentifier);
            }
            return GetSTARFromRouteThatDoesNotEndWithStar(starList, route, starId, runwayIdentifier);
        }

        private static ISidStarWrapper GetSTARFromRouteThatDoesNotEndWithStar(IEnumerable<ESIDSTAR> starList, EFlightRoute route, string starId, string runwayIdentifier)
        {
            // Get the last enroute point in ATC route
            var lastPointIdent = GetLastRoutePointId(route);

            var sidStarWrapperList = new List<ISidStarWrapper>();

            // Loop through result list
            foreach (var star in starList)
            {
                foreach (IRunway rc in star.RunwayConnections)
                {
                    // if runway is null or the runway is equal to actual spec
                    if (string.IsNullOrEmpty(runwayIdentifier) || rc.Identifier == runwayIdentifier)
                    {
                        var wrapperList = GetSidStarWrapperList(star, runwayIdentifier, lastPointIdent).ToList();
                        sidStarWrapperList.AddRange(wrapperList);
                    }
                }
            }
            // The matched point is the route's last enroute point, e.g. "DEF" for items "XYZ DCT
            // DEF".
            return GetOrderedStarList(sidStarWrapperList, starId);
        }

        private static ISidStarWrapper GetSTARFromRouteThatEndsWithStar(IEnumerable<ESIDSTAR> starList, EFlightRoute route, string starId, string runwayIdentifier)
        {
            if (route == null || route.ATCRouteItems == null || !route.ATCRouteItems.Any())
            {
                return null;
            }
            // Get the last enroute point in ATC route
            var lastPointIdent = GetLastRoutePointId(route);
            

            if (lastPointIdent != starId) // if the most distant point in navigation database is not equal to first waypoint in STAR
                return null;

            // Get the second last point in ATC route (if it is a STAR)
            string lastPointIdent2 = null;
            // The point before the STAR is the last non-DCT item once the final item is dropped.
            // For items "XYZ DCT DEF ARR1A", starId is "ARR1A" and the point is "DEF".
            var atcItem = route.ATCRouteItems.Count() >= 2 ? route.ATCRouteItems.Take(route.ATCRouteItems.Count() - 1).LastOrDefault(i => i.ItemName != EFlightRoute.DCTString) : null;
            lastPointIdent2 = atcItem == null ? string.Empty : atcItem.ItemName;

            var sidStarWrapperList = new List<ISidStarWrapper>();

            foreach (var star in starList)
            {
                foreach (IRunway rc in star.RunwayConnections)
                {
                    // if runway is null or the runway is equal to actual spec
                    if (string.IsNullOrEmpty(runwayIdentifier) || rc.Identifier == runwayIdentifier)
                    {
                        // A path is matched first on the point before the STAR, and the STAR
                        // identifier is the fallback, as in the SID case.
                        var wrapperList = GetSidStarWrapperList(star, runwayIdentifier, lastPointIdent2).ToList(); ;
                        if (wrapperList == null || !wrapperList.Any())
                        {
                            wrapperList = GetSidStarWrapperList(star, runwayIdentifier, lastPointIdent).ToList(); ;
                        }
                        sidStarWrapperList.AddRange(wrapperList);
                    }
                }
            }

            return GetOrderedStarList(sidStarWrapperList, starId);
        }

        /// <summary>
        /// Same ordering as GetOrderedSidList: the longest wrapper with the requested identifier,
        /// otherwise the longest overall, and null for an empty list.
        /// </summary>
        private static ISidStarWrapper GetOrderedStarList(List<ISidStarWrapper> sidStarWrapperList, string starId)
        {
            if (sidStarWrapperList == null || !sidStarWrapperList.Any())
            {
                return null;
            }

            if (sidStarWrapperList.Any(s => s.Identifier == starId))
            {
                return sidStarWrapperList.Where(s => s.Identifier == starId).OrderByDescending(s => s.Distance).FirstOrDefault();
            }
            return sidStarWrapperList.OrderByDescending(s => s.Distance).FirstOrDefault();
        }

        private static bool DoesRouteEndWithStar(EFlightRoute route, string starId)
        {
            // For an empty route, an empty starId counts as a match, and the ends-with branch then
            // returns null.
            return GetLastRoutePointId(route) == starId;
        }

        private static string GetLastRoutePointId(EFlightRoute route)
        {
            if (route == null || route.ATCRouteItems == null || !route.ATCRouteItems.Any())
            {
                return string.Empty;
            }
            // Searches from the end and skips DCT entries, so "ABC DEF DCT" gives "DEF".
            var lastPoint = route.ATCRouteItems.LastOrDefault(i => i.ItemName != EFlightRoute.DCTString);
            if (lastPoint != null)
            {
                return lastPoint.ItemName;
            }

            return string.Empty;
        }

        /// <summary>
        /// Picks an approach path at the destination. Without a STAR it starts from the route's
        /// last point. With a STAR it starts from the STAR's last point and is restricted to the
        /// STAR's runway. The result is the best match by category and distance, or null when
        /// nothing fits.
        /// </summary>
        public static ISidStarWrapper GetApproach(IAirport destinationAirport, DateTime arrivalTime, EFlightRoute route, ISidStarWrapper star, bool shouldAlwaysConnectApproachesToStars, string approachId = "", string runwayIdentifier = "", bool shouldGetLongestApproach = true, string approachPathIdentifier = "")
        {
            if (destinationAirport == null || route == null)
            {
                return null;
            }

            var approachesList = NavigationDataManagerAccessor.Instance(arrivalTime > DateTime.MinValue ? arrivalTime : DateTime.UtcNow, false).Repository.GetApproachListForAirport(destinationAirport.Identifier);

            if (approachesList == null || !approachesList.Any())
                return null;

            string lastRoutePointId = null;
            var approachWrapperList = new List<SidStarWrapper>();

            if (star == null) // If STAR is not available for destination, then get the approach from the last route point in the route.. Unless approach is directly connectable to route..
            {
                // LastPointIdWithoutLevelchange is used as the starting point, so an item carrying
                // a speed or level suffix does not stop the match.
                lastRoutePointId = route.LastPointIdWithoutLevelchange;
                var approachesWithPartStartingAtLastPoint = approachesList.Where(a => a.HasPartsStartingAt(lastRoutePointId));

                foreach (var approach in approachesWithPartStartingAtLastPoint)
                {
                    foreach (var runway in approach.RunwayConnections)
                    {
                        var completePaths = approach.GetCompletePaths(runway);
                        foreach (var path in completePaths)
                        {
                            if (path.Any())
                            {
                                var startingPath = path.GetPathStartingAt(lastRoutePointId);
                                // An approach is kept only when some complete path has a part
                                // starting exactly at the route's last point. The wrapper records
                                // that point as the entry point.
                                if (startingPath != null && startingPath.FirstPoint().Identifier == lastRoutePointId)
                                {
                                    var approachWrapper = new SidStarWrapper(approach, runway, startingPath.FirstPoint());
                                    if (AddApproachToList(approachWrapper, approachPathIdentifier))
                                    {
                                        approachWrapperList.Add(approachWrapper);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            else // With a STAR, the approach can always be connected.
            {
                // A STAR with an empty path gives an empty starting point, so only
                // shouldAlwaysConnectApproachesToStars can still admit approaches.
                lastRoutePointId = !star.Path.Any() ? string.Empty : star.Path.LastPoint().Identifier;

                var runway = star.RunwayIdentifier;

                // With the always-connect flag, every approach at the airport is considered.
                // Without it, an approach must have a part starting at the STAR's last point.
                var approachesWithPartStartingAtLastPoint = approachesList.Where(a => a.HasPartsStartingAt(lastRoutePointId) || shouldAlwaysConnectApproachesToStars);

                foreach (var approach in approachesWithPartStartingAtLastPoint)
                {
                    foreach (var runwayConnection in approach.RunwayConnections.Where(r => r.Identifier == runway))
                    {
                        var approachList = new List<SidStarWrapper>();
                        var completePaths = approach.GetCompletePaths(runwayConnection);
                        foreach (var path in completePaths)
                        {
                            if (path.Any())
                            {
                                var startingPath = path.GetPathStartingAt(lastRoutePointId);

                                // With the always-connect flag, a path is accepted even when its
                                // part does not begin at the STAR's last point, provided
                                // GetPathStartingAt returned a path.
                                if (startingPath != null && (startingPath.FirstPoint().Identifier == lastRoutePointId || shouldAlwaysConnectApproachesToStars))
                                {
                                    var approachWrapper = new SidStarWrapper(approach, runwayConnection, startingPath.FirstPoint());
                                    if (AddApproachToList(approachWrapper, approachPathIdentifier))
                                    {
                                        approachList.Add(approachWrapper);
                                    }
                                }
                            }
                        }

                        // When the flag is set and no path was accepted for this runway, the
                        // approach's paths without enroute transitions are offered instead, each
                        // entered at its first point.
                        if (shouldAlwaysConnectApproachesToStars && !approachList.Any())
                        {
                            var cleanedPaths = approach.GetCompletePathsWithoutEnrouteTransitions(runwayConnection);
                            foreach (var cleanedPath in cleanedPaths)
                            {
                                if (cleanedPath.Any())
                                {
                                    var approachWrapper = new SidStarWrapper(approach, runwayConnection, cleanedPath.FirstPoint());
                                    if (AddApproachToList(approachWrapper, approachPathIdentifier))
                                    {
                                        approachList.Add(approachWrapper);
                                    }
                                }
                            }
                        }

                        foreach (var approachitem in approachList)
                        {
                            approachWrapperList.Add(approachitem);
                        }
                    }
                }
            }

            if (!approachWrapperList.Any())
                return null;

            // Sorting is by ApproachCategory ascending, then by Distance. For example, two
            // category-1 approaches of 20 and 35 give the 35 one by default, or the 20 one when
            // shouldGetLongestApproach is false.
            if (!shouldGetLongestApproach)
            {
                return approachWrapperList.OrderBy(a => a.ApproachCategory).ThenBy(a => a.Distance).First();
            }
            else
            {
                return approachWrapperList.OrderBy(a => a.ApproachCategory).ThenByDescending(a => a.Distance).First();
            }

        }

        private static bool AddApproachToList(SidStarWrapper approach, string approachPathIdentifier)
        {
            // An empty path filter accepts every approach. Otherwise only a path whose identifier
            // equals the filter exactly is accepted.
            if (string.IsNullOrEmpty(approachPathIdentifier))
            {
                return true;
            }

            if (approachPathIdentifier.Equals(approach.Path?.Identifier))
            {
                return true;
            }

            return false;
        }

        /// <param name="sidStar"></param>
        /// <param name="runwayIdentifier">Can be null or empty</param>
        /// <param name="enrouteWaypointIdentifier"></param>
        private static IEnumerable<ISidStarWrapper> GetSidStarWrapperList(ESIDSTAR sidStar, string runwayIdentifier, string enrouteWaypointIdentifier)
        {
            // Find waypoints that is connection to the SID/STAR
            // Waypoints are either a sid or star waypoint
            var wrapperList = new List<ISidStarWrapper>();
            if (sidStar == null)
            {
                return wrapperList;
            }
            var waypointIdentifier = enrouteWaypointIdentifier;

            // A suffix after a slash is removed before matching, so "ABC/N0450F350" is searched as
            // "ABC". A slash at index 0 is left in place.
            if (enrouteWaypointIdentifier.IndexOf("/", StringComparison.Ordinal) > 0)
            {
                var atcItem = enrouteWaypointIdentifier;
                waypointIdentifier = atcItem.Substring(0, atcItem.IndexOf("/", StringComparison.Ordinal));
            }

            var runwayConnections = sidStar.RunwayConnections;
            // With a runway given, only that runway's connections are searched. With none given,
            // every connection of the procedure is searched.
            if (!string.IsNullOrEmpty(runwayIdentifier))
            {
                runwayConnections = runwayConnections.Where(r => r.Identifier == runwayIdentifier).ToList();
            }

            foreach (var runwayConnection in runwayConnections)
            {
                var completePaths = sidStar.GetCompletePaths(runwayConnection);
                foreach (var completePath in completePaths)
                {
                    if (!completePath.Any())
                    {
                        continue;
                    }
                    // One wrapper is added for every complete path that contains the waypoint,
                    // entered at the first point with that identifier. Paths without it add
                    // nothing.
                    var containsPoint = completePath.Points.Any(point => point.Identifier == waypointIdentifier);

                    if (containsPoint)
                    {
                        var waypoint = completePath.Points.FirstOrDefault(point => point.Identifier == waypointIdentifier);
                        wrapperList.Add(new SidStarWrapper(sidStar, runwayConnection, waypoint));
                    }
                }
            }
            return wrapperList;
        }

        public static void UpdateAdditionalProcedureDistance(this IUser user, EFlightRoute route)
        {
            if (route == null)
            {
                return;
            }

            // The SID and the STAR are each handled by the overload below, and a missing one is
            // skipped.
            if (route.SID != null)
            {
                UpdateAdditionalProcedureDistance(user, route.SID);
            }

            if (route.STAR != null)
            {
                UpdateAdditionalProcedureDistance(user, route.STAR);
            }
        }

        public static void UpdateAdditionalProcedureDistance(this IUser user, ISidStarWrapper airportProcedure)
        {
            if (airportProcedure == null)
            {
                return;
            }
            // Procedures of undefined kind, approaches and missed-approach wrappers are left
            // without an additional distance.
            if (airportProcedure.SimpleType == ESIDSTAR.SIDOrSTAR.Undefined || airportProcedure.Type == ESIDSTAR.SIDSTARType.Approach || airportProcedure is global::SelnoTix.NavigationDatabase.Route.IMissedApproachWrapper)
            {
                return;
            }

            if (airportProcedure == null || airportProcedure.Path == null || !airportProcedure.Path.Any())
            {
                return;
            }
            var lastPointIdentifier = airportProcedure.Path.LastPoint().Identifier;

            // The lookup is by airport, procedure identifier, runway and the last point of the
            // path, using the user's application configuration.
            var additionalProcedureDistanceList = ASConfiguration.EApplication.UserInstance(user).AdditionalProcedureDistancesManager.GetAdditionalProcedureDistances(airportProcedure.Airport, airportProcedure.Identifier, airportProcedure.RunwayIdentifier, lastPointIdentifier).ToList();

            if (additionalProcedureDistanceList == null || !additionalProcedureDistanceList.Any())
            {
                // No entry found clears any earlier value. When several entries are found, only
                // the first distance is used.
                airportProcedure.AdditionalDistance = null;
            }
            else
            {
                airportProcedure.AdditionalDistance = additionalProcedureDistanceList.First().Distance;
            }
        }
    
        public static Dictionary<string, List<string>> GetNoUseSIDListForAirport(this IAirport airport, IUser user)
        {
            // Reads the user's whole no-use table, keyed by airport and then by runway. An airport
            // missing from the table gives an empty dictionary.
            var allUserNoUseSidList = Mediator.MSIDSTARAvailabilityManager.GetAllNoUseSidsForUser(user);
            if (allUserNoUseSidList == null || !allUserNoUseSidList.ContainsKey(airport.Identifier))
            {
                return new Dictionary<string, List<string>>();
            }
            return allUserNoUseSidList[airport.Identifier];
        }

        public static Dictionary<string, List<string>> GetNoUseSTARListForAirport(this IAirport airport, IUser user)
        {
            var allUserNoUseStarList = Mediator.MSIDSTARAvailabilityManager.GetAllNoUseStarsForUser(user);
            if (allUserNoUseStarList == null || !allUserNoUseStarList.ContainsKey(airport.Identifier))
            {
                return new Dictionary<string, List<string>>();
            }
            return allUserNoUseStarList[airport.Identifier];
        }

        public static Dictionary<string, List<string>> GetNoUseSids(this EFlightSpecification flightSpec, IAirport airport)
        {
            var outerDictionary = new Dictionary<string, Dictionary<string, List<string>>>();

            if (flightSpec == null)
            {
                return new Dictionary<string, List<string>>();
            }

            // The starting point is the user's stored no-use table, or an empty table when the
            // manager returns null. Entries from the availability check below are added to it.
            outerDictionary = Mediator.MSIDSTARAvailabilityManager.GetAllNoUseSidsForUser(flightSpec.User) ?? new Dictionary<string, Dictionary<string, List<string>>>(); ;

            // Only unavailable entries for this airport are used. Each adds its procedure
            // identifier under its runway, and entries with no procedure identifier still create
            // an empty runway list.
            var noUseSids = GetSIDSTARAvailability(flightSpec).ToList().Where(a => !a.IsAvailable && a.Airport != null && a.Airport.Identifier == airport.Identifier);
            foreach (var availability in noUseSids)
            {
                if (!outerDictionary.ContainsKey(airport.Identifier))
                {
                    outerDictionary.Add(airport.Identifier, new Dictionary<string, List<string>>());
                }

                if (!outerDictionary[airport.Identifier].ContainsKey(availability.Runway))
                {
                    outerDictionary[airport.Identifier].Add(availability.Runway, new List<string>());
                }

                if (!string.IsNullOrEmpty(availability.ProcedureIdent))
                {
                    outerDictionary[airport.Identifier][availability.Runway].Add(availability.ProcedureIdent);
                }
            }

            // When neither source knows the airport, an empty dictionary is returned, so callers
            // never receive null from here.
            if (!outerDictionary.ContainsKey(airport.Identifier))
            {
                return new Dictionary<string, List<string>>();
            }
         
            return outerDictionary[airport.Identifier];
        }
            
        public static Dictionary<string, List<string>> GetNoUseStars(this EFlightSpecification flightSpec, IAirport airport)
        {
            var outerDictionary = new Dictionary<string, Dictionary<string, List<string>>>();
            if (flightSpec == null)
            {
                return new Dictionary<string, List<string>>();
            }

            // Same merge as GetNoUseSids, starting from the user's stored no-use STAR table.
            outerDictionary = Mediator.MSIDSTARAvailabilityManager.GetAllNoUseStarsForUser(flightSpec.User) ?? new Dictionary<string, Dictionary<string, List<string>>>(); ;

            var noUseSids = GetSIDSTARAvailability(flightSpec).ToList().Where(a => !a.IsAvailable && a.Airport != null && a.Airport.Identifier == airport.Identifier);
            foreach (var availability in noUseSids)
            {
                if (!outerDictionary.ContainsKey(airport.Identifier))
                {
                    outerDictionary.Add(airport.Identifier, new Dictionary<string, List<string>>());
                }

                if (!outerDictionary[airport.Identifier].ContainsKey(availability.Runway))
                {
                    outerDictionary[airport.Identifier].Add(availability.Runway, new List<string>());
                }

                if (!string.IsNullOrEmpty(availability.ProcedureIdent))
                {
                    outerDictionary[airport.Identifier][availability.Runway].Add(availability.ProcedureIdent);
                }
            }

            if (!outerDictionary.ContainsKey(airport.Identifier))
            {
                return new Dictionary<string, List<string>>();
            }

            return outerDictionary[airport.Identifier];
        }

        public static IEnumerable<IESIDSTARAvailability> GetSIDSTARAvailability(EFlightSpecification flightSpec)
        {
            // A new availability manager is created on every call. Its entries are then resolved
            // against point identifiers for the flight's departure time and its departure and
            // destination airports.
            var manager = Mediator.MSIDSTARAvailabilityManager.CreateManagerInstance(null, flightSpec.User);
            var availabilities = manager.GetSIDSTARAvailability(flightSpec);
            availabilities = manager.ResolveAvailabilitiesWithPointIds(availabilities, flightSpec.DepartureTime, flightSpec.DepartureAirport, flightSpec.DestinationAirport);

            return availabilities;
        }

        public static void UpdateRunwaysFromFlightRoute(this EFlightSpecification flightSpec, EFlightRoute flightRoute)
        {
            if (flightSpec == null || flightRoute == null)
            {
                return;
            }

            // When the specification blocks runway updates, neither the runways nor the resolved
            // route are touched.
            if (flightSpec.ShouldRunwayUpdatesBeBlocked)
            {
                return;
            }

            // The departure runway is taken from the SID only for DepartureRoute legs, and only
            // when the current runway is missing or differs from the SID's runway.
            if (flightRoute.SpecificRuteType == SpecificRouteType.DepartureRoute && DepartureAirport(flightSpec, flightRoute.SpecificRuteType) != null)
            {
                if (DepartureRunway(flightSpec, flightRoute.SpecificRuteType) == null || DepartureRunway(flightSpec, flightRoute.SpecificRuteType).Identifier != flightRoute.SID?.RunwayIdentifier)
                {
                    if (flightRoute.SID != null)
                    {
                        var lSIDRunway = GetRunway(flightSpec, DepartureAirport(flightSpec, flightRoute.SpecificRuteType), flightRoute.SID.RunwayIdentifier);
                        flightSpec.DepartureRunway = lSIDRunway;
                    }
                }
            }

            // For every leg type, the end runway is updated from the STAR's runway when it is
            // missing or differs. If no runway is found that way, the approach's runway is used.
            if (DestinationAirport(flightSpec, flightRoute.SpecificRuteType) != null)
            {
                if (DestinationRunway(flightSpec, flightRoute.SpecificRuteType) == null || DestinationRunway(flightSpec, flightRoute.SpecificRuteType).Identifier != flightRoute.STAR?.RunwayIdentifier)
                {
                    ERunway lSTARRunway = null;

                    if (flightRoute.STAR != null)
                    {
                        lSTARRunway = GetRunway(flightSpec, DestinationAirport(flightSpec, flightRoute.SpecificRuteType), flightRoute.STAR.RunwayIdentifier);
                        SetDestinationRunway(flightSpec, flightRoute.SpecificRuteType, lSTARRunway);
                    }

                    // The approach is the fallback, used when there is no STAR or the STAR's
                    // runway is not in the navigation data.
                    if (lSTARRunway == null && flightRoute.Approach != null)
                    {
                        lSTARRunway = GetRunway(flightSpec, DestinationAirport(flightSpec, flightRoute.SpecificRuteType), flightRoute.Approach.RunwayIdentifier);
                        SetDestinationRunway(flightSpec, flightRoute.SpecificRuteType, lSTARRunway);
                    }
                }
            }

            // Also Update the resolved route 
            IATCRouteResolverResult lResult = new ATCRouteResolverResult();
            // The result object starts fresh here, so a failure inside SetResolvedRoute is recorded
            // on it and logged by its own catch block.
            SetResolvedRoute(flightSpec.DepartureTime, flightSpec.User, flightRoute, ref lResult);
        }

        public static ERunway GetRunway(this EFlightSpecification flightSpec, IAirport airport, string runway)
        {
            if (airport == null)
            {
                return null;
            }
            // A null airport gives null. The lookup itself uses the airport's identifier.
            return GetRunway(flightSpec, airport.Identifier, runway);
        }

        public static ERunway GetRunway(this EFlightSpecification flightSpec, string airportICAOIdentifier, string runway)
        {
            if (string.IsNullOrEmpty(airportICAOIdentifier) || string.IsNullOrEmpty(runway))
            {
                return null;
            }

            // The runway must match both airport identifier and runway identifier exactly, and
            // navigation data for the specification's departure time is used. Empty inputs give
            // null.
            return NavigationDataManagerAccessor.Instance(flightSpec.DepartureTime, true).Repository.Runways.FirstOrDefault(r => r.Airport.Identifier == airportICAOIdentifier && r.Identifier == runway);
        }

        public static bool SetResolvedRoute(DateTime departureTime, IUser user, EFlightRoute route, ref IATCRouteResolverResult result)
        {
            if (route == null)
            {
                return false;
            }

            // A route that already carries a resolved ATC route returns true at once, and result
            // is left exactly as the caller passed it.
            if (route.ResolvedAtcRoute != null) // Already resolved! Use it.
            {
                return true;
            }

            // The resolver is created before the try block, so an exception while creating it is
            // not caught here and reaches the caller.
            var resolver = new ATCRouteResolverManager(global::NavLookup.NavLookupService.Instance(departureTime, user));

            string lAtcRoute = string.Empty;

            try
            {
                lAtcRoute = route.ATCRouteWithoutSIDSTAR;
            
                // The text without SID and STAR is resolved with both procedure strategies set to
                // None, so the resolver does not add procedures of its own.
                var sidStarInfo = new SidStarInfo() { SidStrategy = SidStarStrategyType.None, StarStrategy = SidStarStrategyType.None };
            
                result = resolver.ResolveAtcRoute(route.DepartureAirport.Airport.Identifier, route.DestinationAirport.Airport.Identifier, lAtcRoute, route.FlightLevel, sidStarInfo);

                // A failed resolve is thrown so that the catch below records it. The stored
                // message reads "ATC route <text> could not be resolved. - <resolver error>".
                if (!result.ResolveSuccess)
                {
                    throw new Exception(result.ATCRouteError);
                }
                var firList = resolver.GetFirListFromResolvedRoute(departureTime, result);
                // On success the resolved route is stored together with the FIRs it crosses. Later
                // calls then take the early return above.
                route.SetResolvedAtcRoute(result.ResolvedRoute, firList);
            }
            catch (Exception ex)
            {
                // Callers pass a fresh result, so the error is recorded on it even when the
                // resolver constructor or ATCRouteWithoutSIDSTAR threw.
                result.ResolveSuccess = false;
                result.ATCRouteError = "ATC route " + lAtcRoute + " could not be resolved. - " + ex.Message;
                ASLogManager.Instance.GetLogger(typeof(FlightRouteExtensionMethods)).Warning(result.ATCRouteError, ex);
            }

            return result.ResolveSuccess;
        }

        #endregion

        /// <summary>
        /// Set to false the first time loading standard Via/NotVia data throws. Because the field
        /// is static, every later GetViaNotViaData call in the process then returns an empty list
        /// without trying again.
        /// </summary>
        private static bool m_ViaNotViaAvailable = true;
        #region NM Validation

        /// <summary>
        /// Decides in three tiers. If user AFTN addresses are set, they alone decide. If not, any
        /// FIR in the flight's FIR list that passes IsEUROCONTROLFir decides. Otherwise the four
        /// airports are checked.
        /// </summary>
        private static bool IsFlightSubjectToNMValidation(EFlightSpecification flightSpec)
        {
            if (flightSpec == null || flightSpec.DepartureAirport == null || flightSpec.DestinationAirport == null)
            {
                return false;
            }

            AFTNAddressesCollection afTNAddressesCollection = flightSpec.UserSpecifiedAFTNAdresses as AFTNAddressesCollection;

            if (afTNAddressesCollection != null)
            {
                var lAftnAdresses = afTNAddressesCollection.ToString();

                // True only when the address text contains one of these two fixed address strings.
                // Any other set of user addresses returns false without looking at FIRs or
                // airports.
                if (lAftnAdresses.Contains("EUCHZMFP") || lAftnAdresses.Contains("EUCBZMFP"))
                {
                    return true;
                }

                // If user Aftn address doesn't contain the PFP or CFP
                return false;
            }
            // -> No user specified AFTN, continue with FIR

            if (flightSpec.FirList != null && flightSpec.FirList.Any())
            {
                foreach (var item in flightSpec.FirList)
                {

                    if (item.IsEUROCONTROLFir())
                    {
                        return true;
                    }

                }

            }

            // If no aftn, continue with airport FIR
            if (new List<string>() { flightSpec.DepartureAirport.Identifier, flightSpec.DestinationAirport.Identifier,
            ( flightSpec.ALT1 == null || String.IsNullOrEmpty(flightSpec.ALT1.Identifier)) ? String.Empty : flightSpec.ALT1.Identifier,
            ( flightSpec.ALT2 == null || String.IsNullOrEmpty(flightSpec.ALT2.Identifier)) ? String.Empty : flightSpec.ALT2.Identifier }.IsAnyEUROCONTROLAirport())
            {
                // Reached when IsAnyEUROCONTROLAirport accepts the list of departure, destination,
                // ALT1 and ALT2 identifiers, where missing alternates are passed as empty strings.
                return true;
            }

            return false;
        }
        #endregion
        #region GetUseSpecifiedATCRoutingForFiling


        /// <summary>
        /// Only departure legs can use the specified ATC routing. The first true value wins: the
        /// specification's flag, then the flag stored on a company route, then the route setting.
        /// Every other leg gets false.
        /// </summary>
        private static bool GetUseSpecifiedATCRoutingForFiling(SpecificRouteType iRouteTypeFor, EFlightSpecification iFlightSpec, EFlightRoute iRoute, bool iUseSpecifiedATCRoutingForFilingFromRouteSetting)
        {
            bool lResult = false;
            if (iRouteTypeFor.Equals(SpecificRouteType.DepartureRoute))
            {
                lResult = iFlightSpec.UseSpecifiedATCRoutingForFiling;

                if (lResult == false && iRoute != null && iRoute.RouteSource.Equals(ERouteSource.CompanyRouteSource))
                {
                    lResult = iRoute.UseSpecifiedATCRoutingForFiling;
                }

                if (lResult == false)
                {
                    lResult = iUseSpecifiedATCRoutingForFilingFromRouteSetting;
                }
            }
            return lResult;
        }
        #endregion

        #region FindShortestRoute
        private static EFlightRoute CheapestRoute(SpecificRouteType iRouteTypeFor, EFlightSpecification iFlightSpec, IAirport iDepartureAirport, IAirport iDestinationAirport, TypeOfRouteUploadSettings iRouteUploadType, bool iUseSpecifiedATCRoutingForFilingFromRouteSetting, IOrderedEnumerable<EFlightRoute> listOfCheapestRoutes, out List<RouteValidationResult> nonValideRoutes)
        {
            EFlightRoute result = null;
            nonValideRoutes = new List<RouteValidationResult>();
            // The upload setting chooses one of three acceptance rules. A setting that matches
            // none of them walks the whole list without accepting anything, so the result is null.
            bool shouldAllowOnlyValidRoutes     = iRouteUploadType.Equals(TypeOfRouteUploadSettings.ValidRoute);
            bool shouldAcceptLastResortRoutes   = iRouteUploadType.Equals(TypeOfRouteUploadSettings.ValidRoutesAndValidCustomRoutes);
            bool shouldAllowAllRoutes           = iRouteUploadType.Equals(TypeOfRouteUploadSettings.AllRoutes);


            foreach (var item in listOfCheapestRoutes)
            {
                // OptimizedFlightLevel of -1 means no optimized level. Any other value replaces
                // the route's flight level before validation.
                if (item != null && item.OptimizedFlightLevel != -1) // Update FlightLevel with optimized flightlevel
                {
                    item.FlightLevel = item.OptimizedFlightLevel;
                }

                // UseSpecifiedATCRoutingForFiling
                bool UseSpecifiedATCRoutingForFiling = GetUseSpecifiedATCRoutingForFiling(iRouteTypeFor, iFlightSpec, item, iUseSpecifiedATCRoutingForFilingFromRouteSetting);

                // In last-resort mode, allowNonValidRoute is true, so ValidateRoute skips the NM
                // check and only the NAV verdict matters.
                var validateResult = ValidateRoute(item, UseSpecifiedATCRoutingForFiling, iFlightSpec, iDepartureAirport, iDestinationAirport, shouldAcceptLastResortRoutes);

                // Every invalid route validated before the loop stops is reported back through
                // nonValideRoutes.
                if (validateResult.IsValid == false)
                {
                    nonValideRoutes.Add(validateResult);
                }

                bool lIsNAVValid = true;
                if (validateResult.NAVValidationResult != null)
                {
                    // The NAV verdict is read directly when a NAV result exists. Without one it
                    // counts as valid.
                    lIsNAVValid = validateResult.NAVValidationResult.IsValid.Value;
                }

                // The first route in sorted order that meets the rule is taken. ValidRoute and
                // AllRoutes need overall validity, while last-resort mode needs only NAV validity.
                if ((shouldAllowOnlyValidRoutes && validateResult.IsValid) || (shouldAllowAllRoutes && validateResult.IsValid) || (shouldAcceptLastResortRoutes && lIsNAVValid))
                {
                    result = item;
                    break;
                }

                // With ValidRoute, only the cheapest route is tried. If it fails, the loop stops
                // and no route is chosen.
                if (shouldAllowOnlyValidRoutes) // Break if we don't want invalid routes and the current route is invalid.
                {
                    break;
                }
            }


            return result;
        }

        private static EFlightRoute FindCheapestRoute(SpecificRouteType iRouteTypeFor, TypeOfRouteUploadSettings iRouteUploadType, bool iUseSpecifiedATCRoutingForFilingFromRouteSetting, EFlightSpecification iFlightSpec, IAirport iDepartureAirport, IAirport iDestinationAirport, List<EFlightRoute> listOfPotentialCompanyRoutes, List<EFlightRoute> listOfPotentialAutoRoutes, IUserSettings iUserSettings, IFlightCalculator iFlightCalculator, out List<RouteValidationResult> nonValideRoutes)
        {
            EFlightRoute result = null;
            EFlightRoute lCheapestCompanyRoute = null, lCheapestAutoRoute = null;
            nonValideRoutes = new List<RouteValidationResult>();
            List<RouteValidationResult> lNonValideRoutesTMP = new List<RouteValidationResult>();

            bool compareCompanyRoutesSuccess = false;
            if (listOfPotentialCompanyRoutes.Count > 0)
            {
                // Company and generated routes are compared in two separate calculator calls, each
                // with a new id. A group whose comparison fails or is empty takes no part in the
                // choice.
                if (iFlightCalculator.CompareRoutesOld(iFlightSpec, listOfPotentialCompanyRoutes, OnRouteCompareException, EFlightCalculationType.RouteCompareAdvanced, OnRouteCompareCompleted, Guid.NewGuid()))
                {
                    compareCompanyRoutesSuccess = true;
                }
            }

            bool compareAutoRoutesSuccess = false;
            if (listOfPotentialAutoRoutes.Count > 0)
            {
                if(iFlightCalculator.CompareRoutesOld(iFlightSpec, listOfPotentialAutoRoutes, OnRouteCompareException, EFlightCalculationType.RouteCompareAdvanced, OnRouteCompareCompleted, Guid.NewGuid()))
                {
                    compareAutoRoutesSuccess = true;
                }
            }
          

            // In CALVELIA mode routes are ranked by RouteTotalCost. Otherwise they are ranked by
            // RouteDistance, and routes with zero or negative distance are excluded.
            if (iUserSettings.IsCALVELIA == true)
            {
                if (compareCompanyRoutesSuccess == true)
                {
                    // Company routes are ranked by RouteTotalCost, cheapest first, and logged
                    // before CheapestRoute walks them.
                    var lSortedCompanyRoutes = listOfPotentialCompanyRoutes.OrderBy(route => route.RouteTotalCost);
                    ShowRoutes(false, lSortedCompanyRoutes);
                    lCheapestCompanyRoute = CheapestRoute(iRouteTypeFor, iFlightSpec, iDepartureAirport, iDestinationAirport, iRouteUploadType, iUseSpecifiedATCRoutingForFilingFromRouteSetting, lSortedCompanyRoutes, out lNonValideRoutesTMP);
                    foreach (var item in lNonValideRoutesTMP)
                    {
                        nonValideRoutes.Add(item);
                    }
                }

                if (compareAutoRoutesSuccess == true)
                {
                    var lSortedAutoRoutes = listOfPotentialAutoRoutes.OrderBy(route => route.RouteTotalCost);
                    ShowRoutes(false, lSortedAutoRoutes);
                    lCheapestAutoRoute = CheapestRoute(iRouteTypeFor, iFlightSpec, iDepartureAirport, iDestinationAirport, iRouteUploadType, iUseSpecifiedATCRoutingForFilingFromRouteSetting, lSortedAutoRoutes, out lNonValideRoutesTMP);
                    foreach (var item in lNonValideRoutesTMP)
                    {
                        nonValideRoutes.Add(item);
                    }
                }

                // Select cheapest route 
                result = lCheapestCompanyRoute;
                // The company route wins ties. The generated route replaces it only when strictly
                // cheaper, or when there is no company pick at all.
                if (lCheapestCompanyRoute != null && lCheapestAutoRoute != null)
                {
                    if (lCheapestCompanyRoute.RouteTotalCost > lCheapestAutoRoute.RouteTotalCost)
                    {
                        result = lCheapestAutoRoute;
                    }
                }
                else if (lCheapestAutoRoute != null)
                {
                    result = lCheapestAutoRoute;
                }

                // Log result
                if (result != null)
                {
                    ASLogManager.Instance.GetLogger(typeof(FlightRouteExtensionMethods)).InfoFormat("FindCheapestRoute - Cheapest Route result -> Source='{0}' ATCRoute='{1}' RouteTotalCost='{2}'", result.RouteSource.ShortName, result.ATCRoute, result.RouteTotalCost);
                }
            }
            else
            {
                if (compareCompanyRoutesSuccess == true)
                {
                    // Routes with zero or negative distance are left out, and the rest are ranked
                    // shortest first.
                    var lSortedCompanyRoutes = listOfPotentialCompanyRoutes.Where(route => route.RouteDistance > ASLength.Zero).OrderBy(route => route.RouteDistance);
                    ShowRoutes(true, lSortedCompanyRoutes);
                    lCheapestCompanyRoute = CheapestRoute(iRouteTypeFor, iFlightSpec, iDepartureAirport, iDestinationAirport, iRouteUploadType, iUseSpecifiedATCRoutingForFilingFromRouteSetting, lSortedCompanyRoutes, out lNonValideRoutesTMP);
                    foreach (var item in lNonValideRoutesTMP)
                    {
                        nonValideRoutes.Add(item);
                    }
                }

                if (compareAutoRoutesSuccess == true)
                {
                    var lSortedAutoRoutes = listOfPotentialAutoRoutes.Where(route => route.RouteDistance > ASLength.Zero).OrderBy(route => route.RouteDistance);
                    ShowRoutes(true, lSortedAutoRoutes);
                    lCheapestAutoRoute = CheapestRoute(iRouteTypeFor, iFlightSpec, iDepartureAirport, iDestinationAirport, iRouteUploadType, iUseSpecifiedATCRoutingForFilingFromRouteSetting, lSortedAutoRoutes, out lNonValideRoutesTMP);
                    foreach (var item in lNonValideRoutesTMP)
                    {
                        nonValideRoutes.Add(item);
                    }
                }

                // Select route 
                result = lCheapestCompanyRoute;
                if (lCheapestCompanyRoute != null && lCheapestAutoRoute != null)
                {
                    // For example, a company route of 500 NM and a generated route of 480 NM give
                    // the generated route, while equal distances keep the company route.
                    if (lCheapestCompanyRoute.RouteDistance > lCheapestAutoRoute.RouteDistance)
                    {
                        result = lCheapestAutoRoute;
                    }
                }
                else if (lCheapestAutoRoute != null)
                {
                    result = lCheapestAutoRoute;
                }

                // Log result
                if (result != null)
                {
                    ASLogManager.Instance.GetLogger(typeof(FlightRouteExtensionMethods)).InfoFormat("FindCheapestRoute - Cheapest Route result -> Source='{0}' ATCRoute='{1}' Distance='{2}'", result.RouteSource.ShortName, result.ATCRoute, result.RouteDistance);
                }
            }

            return result;
        }

        /// <summary>
        /// Logs one line for every non-null route in the order it will be tried: distance when
        /// showDistance is true, total cost otherwise.
        /// </summary>
        private static void ShowRoutes(bool showDistance, IOrderedEnumerable<EFlightRoute> listOfRoutes)
        {
            foreach (var route in listOfRoutes)
            {
                if (route != null)
                {
                    if (showDistance == true)
                    {
                        ASLogManager.Instance.GetLogger(typeof(FlightRouteExtensionMethods)).InfoFormat("FindShortestRoute - Source='{0}' ATCRoute='{1}' Distance='{2}'", route.RouteSource.ShortName, route.ATCRoute, route.RouteDistance);
                    }
                    else
                    {
                        ASLogManager.Instance.GetLogger(typeof(FlightRouteExtensionMethods)).InfoFormat("FindCheapestRoute - Source='{0}' ATCRoute='{1}' RouteTotalCost='{2}'", route.RouteSource.ShortName, route.ATCRoute, route.RouteTotalCost);
                    }
                }
            }
        }
        #endregion

        public static Request CreateAutoRouteRequest(int iNumberOfRoutes, IUser iUser, Domain.ASInterfaces.EntityInterfaces.IEAircraft iAircraft, IAirport iDepartureAirport, IAirport iDestinationAirport, DateTime iScheduledTimeOfDeparture, string iCostOptimizationType, bool iMustUseOTS, int iSuggestedFlightLevel, Domain.ASInterfaces.EntityInterfaces.IEFlightRules iFlightRules, IEATCTypeOfFlight iTypeOfFlight, ASMass iTakeOffMass, IEFlightATCItem18 iATCItem18, List<IPoint> viaPoints, List<IPoint> notViaPoints, List<string> avoidFirList, List<string> avoidCountryList)
        {
            // The customer name, aircraft, airports and scheduled departure come straight from the
            // inputs. The take-off mass is sent as whole kilograms and the wake category as a
            // service enum.
            Request request = new Request
            {
                NumberOfRoutes = iNumberOfRoutes,
                Credentials = new WebServices.GenerateRouteServiceReference.Credentials
                {
                    CustomerName = iUser.CurrentAccount.Name
                },
                Aircraft = new WebServices.GenerateRouteServiceReference.Aircraft
                {
                    TailNumber = iAircraft.TailNumber,
                    TypeOfAircraft = iAircraft.Type.ICAOId,
                    TakeOfWeightInKilo = ToTakeOffWeightInKilo(iTakeOffMass),
                    WakeTurbolenceCategory = ToWakeTurbolenceCategory(iAircraft.ATCInfo.WakeTurbulenceCategory),

                },
                DepartureAirport = new WebServices.GenerateRouteServiceReference.Airport
                {
                    Icao = iDepartureAirport.Identifier,
                    Latitude = iDepartureAirport.Position.Latitude,
                    Longitude = iDepartureAirport.Position.Longitude
                },
                DestinationAirport = new WebServices.GenerateRouteServiceReference.Airport
                {
                    Icao = iDestinationAirport.Identifier,
                    Latitude = iDestinationAirport.Position.Latitude,
                    Longitude = iDestinationAirport.Position.Longitude
                },
                FlightTime = new WebServices.GenerateRouteServiceReference.FlightTime
                {
                    ScheduledTimeOfDeparture = iScheduledTimeOfDeparture
                }
            };

            // Each flag is set by a substring test on the whole equipment code, so a letter also
            // matches when it appears inside a two-character code. The two-character codes are
            // tested separately in the To*Equipment helpers.
            var radioAndNavEquipment = new WebServices.GenerateRouteServiceReference.RadioAndNavEquipment();
            radioAndNavEquipment.ACARSEquipment = ToACARSEquipment(iAircraft.ATCInfo.Equipment);
            radioAndNavEquipment.ADF = iAircraft.ATCInfo.Equipment.Contains("F");
            radioAndNavEquipment.CPDLCEquipment = ToCPDLCEquipment(iAircraft.ATCInfo.Equipment);
            radioAndNavEquipment.DME = iAircraft.ATCInfo.Equipment.Contains("D");
            radioAndNavEquipment.GBASLandingSystem = iAircraft.ATCInfo.Equipment.Contains("A");
            radioAndNavEquipment.GNSS = iAircraft.ATCInfo.Equipment.Contains("G");
            radioAndNavEquipment.HFRTF = iAircraft.ATCInfo.Equipment.Contains("H");
            radioAndNavEquipment.ILS = iAircraft.ATCInfo.Equipment.Contains("L");
            radioAndNavEquipment.INS = iAircraft.ATCInfo.Equipment.Contains("I");
            radioAndNavEquipment.LORAN = iAircraft.ATCInfo.Equipment.Contains("C");
            radioAndNavEquipment.LPV = iAircraft.ATCInfo.Equipment.Contains("B");
            radioAndNavEquipment.MLS = iAircraft.ATCInfo.Equipment.Contains("K");
            radioAndNavEquipment.MNPS = iAircraft.ATCInfo.Equipment.Contains("X");
            radioAndNavEquipment.Other = iAircraft.ATCInfo.Equipment.Contains("Z");
            radioAndNavEquipment.PBN = iAircraft.ATCInfo.Equipment.Contains("R");
            radioAndNavEquipment.RCPEquipment = ToRCPEquipment(iAircraft.ATCInfo.Equipment);
            radioAndNavEquipment.RTFEquipment = ToRTFEquipment(iAircraft.ATCInfo.Equipment);
            radioAndNavEquipment.RVSM = iAircraft.ATCInfo.Equipment.Contains("W");
            radioAndNavEquipment.StandardEquipment = iAircraft.ATCInfo.Equipment.Contains("S");
            radioAndNavEquipment.TACAN = iAircraft.ATCInfo.Equipment.Contains("T");
            radioAndNavEquipment.UHF = iAircraft.ATCInfo.Equipment.Contains("U");
            radioAndNavEquipment.VHF = iAircraft.ATCInfo.Equipment.Contains("V");
            radioAndNavEquipment.VHF833Spacing = iAircraft.ATCInfo.Equipment.Contains("Y");
            radioAndNavEquipment.VOR = iAircraft.ATCInfo.Equipment.Contains("O");

            // Surveillance flags are tested the same way on the SSR code string. Mode S details
            // are built by ToModeS.
            var aircraftSurvEq = new WebServices.GenerateRouteServiceReference.AircraftSurveillanceEquipment();
            aircraftSurvEq.ADSCapabilities = ToADSCapabilities(iAircraft.ATCInfo.SSR);
            aircraftSurvEq.ModeA = iAircraft.ATCInfo.SSR.Contains("A");
            aircraftSurvEq.ModeAC = iAircraft.ATCInfo.SSR.Contains("C");
            aircraftSurvEq.ModeS = ToModeS(iAircraft.ATCInfo.SSR);

            var equipment = new WebServices.GenerateRouteServiceReference.Equipment();

            // Values from the Item 18 COM, DAT and NAV fields are split on spaces. An empty list
            // leaves the request field null; otherwise COM and NAV are joined with single spaces.
            List<string> communicationEquipmentList = GetValueFromItem18(iATCItem18, Item18Fields.COM);
            string communicationEqString = communicationEquipmentList.Count == 0 ? null : String.Join(" ", communicationEquipmentList);

            List<string> dataLinkList = GetValueFromItem18(iATCItem18, Item18Fields.DAT);
            WebServices.GenerateRouteServiceReference.DataLink dataEq = dataLinkList.Count == 0 ? null : new WebServices.GenerateRouteServiceReference.DataLink { DataLinkCapabilities = dataLinkList.ToArray() };

            List<string> navigationEquipmentList = GetValueFromItem18(iATCItem18, Item18Fields.NAV);
            string navigationEqString = navigationEquipmentList.Count == 0 ? null : String.Join(" ", navigationEquipmentList);

            equipment.AircraftEquipment = new WebServices.GenerateRouteServiceReference.AircraftEquipment
            {
                PerformanceBasedNavigation = ToPerformanceBasedNavigation(iATCItem18),
                RadioAndNavEquipment = radioAndNavEquipment,
                CommunicationEquipment = communicationEqString,
                DataLink = dataEq,
                NavigationEquipment = navigationEqString
            };
            equipment.AircraftSurveillanceEquipment = aircraftSurvEq;
            request.Equipment = equipment;


            // One FIR airspace entry is created for each FIR in the avoid list. A null list leaves
            // AirspaceConfiguration unset, while an empty list sends an empty array.
            if (avoidFirList != null)
            {
                var airspaces = new List<WebServices.GenerateRouteServiceReference.Airspace>();

                foreach (var fir in avoidFirList)
                {
                    var icaoCode = new WebServices.GenerateRouteServiceReference.IcaoCodes() { Icao = fir };
                    var airspace = new WebServices.GenerateRouteServiceReference.Airspace() { IcaoCodes = new WebServices.GenerateRouteServiceReference.IcaoCodes[] { icaoCode }, Type = WebServices.GenerateRouteServiceReference.Type.FIR };

                    airspaces.Add(airspace);
                }

                request.AirspaceConfiguration = new WebServices.GenerateRouteServiceReference.AirspaceConfiguration() { AvoidAirspaceTypes = airspaces.ToArray() };
            }

            // Countries are sent as ISO3 codes exactly as configured. As with FIRs, null leaves
            // the configuration unset and an empty list sends an empty array.
            if(avoidCountryList != null)
            {
                List<WebServices.GenerateRouteServiceReference.Country> countries = new List<WebServices.GenerateRouteServiceReference.Country>();

                foreach (var countryCode in avoidCountryList)
                {
                    WebServices.GenerateRouteServiceReference.Country country = new WebServices.GenerateRouteServiceReference.Country() { ISO3 = countryCode };
                    countries.Add(country);
                }

                request.CountryConfiguration = new WebServices.GenerateRouteServiceReference.CountryConfiguration() { AvoidCountries = countries.ToArray() };
            }

            // Via and avoid points are always sent, as empty arrays when the lists are null or
            // empty.
            request.PointConfiguration                  = new WebServices.GenerateRouteServiceReference.PointConfiguration() { ViaPoints = ConvertViaPoints(viaPoints).ToArray(), AvoidPoints = ConvertViaPoints(notViaPoints).ToArray() };
            request.RouteConstraints                    = new WebServices.GenerateRouteServiceReference.RouteConstraints() { UseOrganizedTrackSystem = iMustUseOTS };
            // Distance is the default. Only an exact CALVELIA_OPTIMIZATION value switches to the
            // CALVELIA configuration.
            var distanceConfiguration                   = WebServices.GenerateRouteServiceReference.DistanceConfiguration.Distance;
            if (!String.IsNullOrEmpty(iCostOptimizationType) && iCostOptimizationType.Equals(FlightRouteExtensionMethods.CALVELIA_OPTIMIZATION))
            {
                distanceConfiguration = WebServices.GenerateRouteServiceReference.DistanceConfiguration.CALVELIA;
            }
            var flightLevelConfiguration                = new WebServices.GenerateRouteServiceReference.FlightLevelConfiguration() { MaxCruiseFlightLevel = iSuggestedFlightLevel };
            // The suggested flight level becomes MaxCruiseFlightLevel. The cruise speed is always
            // the fixed value from ToCruiseSpeedInKnots.
            request.FlightSpecification                 = new WebServices.GenerateRouteServiceReference.FlightSpecification { DistanceConfiguration = distanceConfiguration, FlightLevelConfiguration = flightLevelConfiguration, CruiseSpeed = ToCruiseSpeedInKnots(), FlightRule = ToFlightRule(iFlightRules), FlightType = ToFlightType(iTypeOfFlight) };

            return request;
        }

        private static List<WebServices.GenerateRouteServiceReference.Point> ConvertViaPoints(List<IPoint> viaNotViaPoints)
        {
            var pointList = new List<WebServices.GenerateRouteServiceReference.Point>();

            if (viaNotViaPoints == null || !viaNotViaPoints.Any())
            {
                return pointList;
            }

            foreach (var point in viaNotViaPoints)
            {
                // Each point is sent with its identifier and position. No ICAO area is included.
                pointList.Add(new WebServices.GenerateRouteServiceReference.Point { Icao = point.Identifier, Latitude = point.Position.Latitude, Longitude = point.Position.Longitude });
            }

            return pointList;
        }
        public static EFlightRoute ConvertAutoRouteToFlightRoute(EFlightSpecification flightSpec, IAirport departureAirport, IAirport destinationAirport, IEFlightRules iFlightRules, int iSuggestedFlightLevel, WebServices.GenerateRouteServiceReference.Route route, ERouteSource routeSource, IESIDSTARCalculationSpecification sidStarCalculationSpecification, Dictionary<string, List<string>> noUseSids, Dictionary<string, List<string>> noUseStars)
        {
            int initialFlightlevel                                          = iSuggestedFlightLevel;
            // A leading speed/level group in the generated route text is removed, and its level
            // becomes the route's starting level; see ExtractATCRouteAndInitialFlightLevel.
            string atcRoute                                                 = ExtractATCRouteAndInitialFlightLevel(route.ATCRoute, ref initialFlightlevel);
            Domain.ASRoute.FlightRouteController.IFlightRouteController lController = flightSpec.GetFlightRouteController(departureAirport, destinationAirport);

            if (lController == null)
            {
                return null;
            }
            // Ensure that noUseSidList is set on the controller, so that the procedures will be uploaded
            lController.SetNoUseSids(new Dictionary<string, Dictionary<string, List<string>>>() { { departureAirport.Identifier, noUseSids } });
            // Each no-use table is wrapped under its airport's identifier before being set on the
            // controller. The controller therefore excludes those procedures when
            // CreateFlightRoute chooses SID and STAR.
            lController.SetNoUseStars(new Dictionary<string, Dictionary<string, List<string>>>() { { destinationAirport.Identifier, noUseStars } });
            EFlightRoute lEmptyRoute = lController.CreateFlightRoute(iFlightRules, atcRoute, sidStarCalculationSpecification);

            if (lEmptyRoute != null)
            {
                lEmptyRoute.FlightLevel = initialFlightlevel;
                lEmptyRoute.RouteSource = routeSource;
                // AirDistance is rounded with Math.Round's default midpoint-to-even rule, so 512.5
                // becomes 512 NM and 513.5 becomes 514 NM.
                var dist = (int)Math.Round(route.AirDistance);
                lEmptyRoute.RouteDistance = ASLength.Create<NauticalMile>(dist);
                // Speed and flight level on the flight rules are updated only when both the
                // aircraft and the flight rules exist.
                if(flightSpec.Aircraft != null && lEmptyRoute.FlightRules != null)
                {
                    lEmptyRoute.FlightRules.Speed = flightSpec.Aircraft.GetCruiseSpeed(initialFlightlevel);
                    lEmptyRoute.FlightRules.Flightlevel = initialFlightlevel;
                }

                // The service's remarks are copied onto the route as messages after its properties
                // are set.
                ExtractRouteMessage(route, lEmptyRoute);
            }

            return lEmptyRoute;
        }

        private static void ExtractRouteMessage(WebServices.GenerateRouteServiceReference.Route route, EFlightRoute flightRoute)
        {
            string routeMessageType                         = "AutoRoutes";
            // Earlier "AutoRoutes" messages are removed first, so converting the same route again
            // does not duplicate them. Errors, warnings and info are all added as INFORMATION,
            // marked with the prefixes (e), (w) and (i).
            flightRoute.RouteMessageRemove(routeMessageType);
            if (route.Remarks.Errors.Count() > 0)
            {
                foreach (Remark error in route.Remarks.Errors)
                {
                    flightRoute.RouteMessageAdd($"(e) {error.Description}", RouteMessageType.INFORMATION, routeMessageType);
                }
            }

            if (route.Remarks.Warnings.Count() > 0)
            {
                foreach (Remark warning in route.Remarks.Warnings)
                {
                    flightRoute.RouteMessageAdd($"(w) {warning.Description}", RouteMessageType.INFORMATION, routeMessageType);
                }
            }

            if (route.Remarks.Info.Count() > 0)
            {
                foreach (Remark info in route.Remarks.Info)
                {
                    flightRoute.RouteMessageAdd($"(i) {info.Description}", RouteMessageType.INFORMATION, routeMessageType);
                }
            }
        }

        private static string ExtractATCRouteAndInitialFlightLevel(string atcRouteFromRoute, ref int initialFlightlevel)
        {
            string result = atcRouteFromRoute;
            Regex reg = new Regex("[N][0-9]{4}[F][0-9]{3}");
            Match match = reg.Match(atcRouteFromRoute);
            // The leading group must start at index 0. For "N0450F350 ABC UL1 DEF", Substring(10)
            // returns "ABC UL1 DEF", dropping the nine-character group and the space, and
            // Substring(6, 3) gives "350". Text without the group is returned unchanged and the
            // level is kept.
            if (match.Success && match.Index == 0)
            {
                int flightLevel = initialFlightlevel;
                result = atcRouteFromRoute.Substring(10);

                if (Int32.TryParse(atcRouteFromRoute.Substring(6, 3), out flightLevel))
                {
                    initialFlightlevel = flightLevel;
                }
            }
            return result;
        }
        public static EFlightRoute ConvertDynamicRouteToFlightRoute(EFlightSpecification flightSpec, IAirport iDepartureAirport, IAirport iDestinationAirport, SelnoTix.Domain.RouteGeneration.Entities.Route route, ERouteSource routeSource, IESIDSTARCalculationSpecification sidStarCalculationSpecification, Dictionary<string, List<string>> noUseSids, Dictionary<string, List<string>> noUseStars)
        {
            // Unlike the generated-route conversion, the starting level defaults to the
            // specification's flight level and the flight rules come from the specification.
            int initialFlightlevel                                          = flightSpec.Flightlevel;
            string atcRoute                                                 = route.ATCRoute;
            ExtractATCRouteAndInitialFlightLevel(route, ref atcRoute, ref initialFlightlevel);
            Domain.ASRoute.FlightRouteController.IFlightRouteController lController = flightSpec.GetFlightRouteController(iDepartureAirport, iDestinationAirport);

            if (lController == null)
            {
                return null;
            }
            // Ensure that noUseSidList is set on the controller, so that the procedures will be uploaded
            lController.SetNoUseSids(new Dictionary<string, Dictionary<string, List<string>>>() { { iDepartureAirport.Identifier, noUseSids } });
            lController.SetNoUseStars(new Dictionary<string, Dictionary<string, List<string>>>() { { iDestinationAirport.Identifier, noUseStars } });
            EFlightRoute lEmptyRoute = lController.CreateFlightRoute(flightSpec.FlightRules, atcRoute, sidStarCalculationSpecification);
            if (lEmptyRoute != null)
            {
                lEmptyRoute.FlightLevel                                     = initialFlightlevel;
                lEmptyRoute.RouteSource                                     = routeSource;
                // The distance is the accumulated distance of the last path point, rounded to
                // whole nautical miles. A route with an empty path cannot supply one.
                var dist = (int)Math.Round(route.Path.Last().AccumulatedDistance.Value);
                lEmptyRoute.RouteDistance                                   = ASLength.Create<NauticalMile>(dist);
            }

            return lEmptyRoute;
        }

        private static void ExtractATCRouteAndInitialFlightLevel(SelnoTix.Domain.RouteGeneration.Entities.Route route, ref string atcRoute, ref int initialFlightlevel)
        {
            Regex reg = new Regex("[N][0-9]{4}[F][0-9]{3}");
            Match match = reg.Match(route.ATCRoute);
            // Same parsing as the string overload, but the result is written through the ref
            // parameter. Without a leading group, atcRoute keeps the value the caller set.
            if (match.Success && match.Index == 0)
            {
                int flightLevel = initialFlightlevel;
                atcRoute = route.ATCRoute.Substring(10);

                if (Int32.TryParse(route.ATCRoute.Substring(6, 3), out flightLevel))
                {
                    initialFlightlevel = flightLevel;
                }
            }
        }

        private static int ToTakeOffWeightInKilo(ASMass iTakeOffMass)
        {
            // The mass is converted to kilograms and rounded with the default midpoint-to-even
            // rule, so 70500.5 kg becomes 70500.
            return Convert.ToInt32(Math.Round(iTakeOffMass.In<Kilogram>(), 0));
        }

        private static WebServices.GenerateRouteServiceReference.WakeTurbolenceCategory ToWakeTurbolenceCategory(string code)
        {
            if (!string.IsNullOrWhiteSpace(code))
            {
                // The comparison ignores case, so "h" and "H" both map to H.
                if (code.Equals("H", StringComparison.InvariantCultureIgnoreCase))
                {
                    return WakeTurbolenceCategory.H;
                }
                if (code.Equals("L", StringComparison.InvariantCultureIgnoreCase))
                {
                    return WakeTurbolenceCategory.L;
                }
                if (code.Equals("M", StringComparison.InvariantCultureIgnoreCase))
                {
                    return WakeTurbolenceCategory.M;
                }
                if (code.Equals("S", StringComparison.InvariantCultureIgnoreCase))
                {
                    return WakeTurbolenceCategory.S;
                }
            }
            // The default value is WakeTurbolenceCategory.M, which is given when the code is null or empty or does not match any of the cases above.
            return WakeTurbolenceCategory.M;
        }

        private static WebServices.GenerateRouteServiceReference.FlightRule ToFlightRule(Domain.ASInterfaces.EntityInterfaces.IEFlightRules flightRules)
        {
            if (flightRules != null)
            {
                // The flight-rule classes are checked in this order. A null or unrecognized rule
                // object is sent as IFR.
                if (flightRules is Domain.ASFlight.Entity.FlightSpecification.FlightRules.EInstrumentalFlightRules)
                {
                    return FlightRule.IFR;
                }
                else if (flightRules is Domain.ASFlight.Entity.FlightSpecification.FlightRules.EVisualFlightRules)
                {
                    return FlightRule.VFR;
                }
                else if (flightRules is Domain.ASFlight.Entity.FlightSpecification.FlightRules.IFRThenVFRFlightRule)
                {
                    return FlightRule.IFRTHENVFR;
                }
                else if (flightRules is Domain.ASFlight.Entity.FlightSpecification.FlightRules.VFRThenIFRFlightRule)
                {
                    return FlightRule.VFRTHENIFR;
                }
            }
            // Default value
            return FlightRule.IFR;
        }

        private static FlightType ToFlightType(Domain.ASInterfaces.EntityInterfaces.IEATCTypeOfFlight typeOfFlight)
        {
            if (typeOfFlight != null)
            {
                // Type Other is sent as MILITARY. A null type or one not listed here is sent as
                // N_A.
                if (typeOfFlight.Type == IEATCTypeOfFlightEnum.Other)
                {
                    return FlightType.MILITARY;
                }
                else if (typeOfFlight.Type == IEATCTypeOfFlightEnum.STATE)
                {
                    return FlightType.STATE;
                }
                else if (typeOfFlight.Type == IEATCTypeOfFlightEnum.ScheduledTransport)
                {
                    return FlightType.SCHEDULED;
                }
                else if (typeOfFlight.Type == IEATCTypeOfFlightEnum.NonScheduledTransport)
                {
                    return FlightType.NON_SCHEDULED;
                }
            }
            // Default value
            return FlightType.N_A;
        }

        private static int ToCruiseSpeedInKnots()
        {
            // The same cruise speed of 400 knots is sent for every aircraft.
            return 400;
        }

        private static List<string> GetValueFromItem18(IEFlightATCItem18 item18, Item18Fields key)
        {
            if (item18 != null)
            {
                // Fields are matched by comparing KeyName with the enum name, and every matching
                // field's value is split on spaces. For example, a COM value "ABC DEF" gives
                // ["ABC", "DEF"].
                return item18.GetFieldListCopy()
                   .Where(x => x.KeyName == key.ToString())
                   .Select(source => source.Value)
                   .SelectMany(stsDelimited => stsDelimited.Split(' '))
                   .ToList();
            }
            else
            {
                return new List<string>();
            }
        }

        private static WebServices.GenerateRouteServiceReference.PerformanceBasedNavigation ToPerformanceBasedNavigation(IEFlightATCItem18 ATCItem18)
        {
            var pbn = new WebServices.GenerateRouteServiceReference.PerformanceBasedNavigation();
            var allPbn = "";
            if (ATCItem18 != null)
            {
                foreach (var item in ATCItem18.GetFieldListCopy())
                {
                    // Values of all PBN fields are joined without a separator, so the tests below
                    // look for codes anywhere in the combined text. For example, "A1B2D1" sets
                    // RNAV10, RNAV5GNSS and RNAV1All.
                    if(item.Key == Item18Fields.PBN)
                    {
                        allPbn += item.Value;
                    }
                }

                if (!string.IsNullOrEmpty(allPbn)) {
                    pbn.RNAV10 = allPbn.Contains("A1");
                    pbn.RNAV1All = allPbn.Contains("D1");
                    pbn.RNAV1DMEDME = allPbn.Contains("D3");
                    pbn.RNAV1DMEDMEIRU = allPbn.Contains("D4");
                    pbn.RNAV1GNSS = allPbn.Contains("D2");
                    pbn.RNAV2All = allPbn.Contains("C1");
                    pbn.RNAV2DMEDME = allPbn.Contains("C3");
                    pbn.RNAV2DMEDMEIRU = allPbn.Contains("C4");
                    pbn.RNAV2GNSS = allPbn.Contains("C2");
                    pbn.RNAV5All = allPbn.Contains("B1");
                    pbn.RNAV5DME = allPbn.Contains("B3");
                    pbn.RNAV5GNSS = allPbn.Contains("B2");
                    pbn.RNAV5INSOrIRS = allPbn.Contains("B5");
                    pbn.RNAV5LoranC = allPbn.Contains("B6");
                    pbn.RNAV5VORDME = allPbn.Contains("B4");
                    pbn.RNP1All = allPbn.Contains("O1");
                    pbn.RNP1DME = allPbn.Contains("O3");
                    pbn.RNP1DMEIRU = allPbn.Contains("O4");
                    pbn.RNP1GNSS = allPbn.Contains("O2");
                    pbn.RNP4 = allPbn.Contains("L1");
                    pbn.RNPApproach = allPbn.Contains("S1");
                    pbn.RNPApproachBAROVNAV = allPbn.Contains("S2");
                    pbn.RNPARApproachWithoutRF = allPbn.Contains("T2");
                    pbn.RNPARApproachWithRF = allPbn.Contains("T1");
                }
            }
            
            return pbn;
        }

        private static WebServices.GenerateRouteServiceReference.ACARSEquipment ToACARSEquipment(string equipmentsCode)
        {
            var acarsEquipment = new WebServices.GenerateRouteServiceReference.ACARSEquipment();
            // Each flag is a substring test on the whole equipment code, so the order of codes in
            // the string does not matter. A null or empty code leaves every flag at its default.
            if (!string.IsNullOrEmpty(equipmentsCode))
            {
                acarsEquipment.FMCWPRACARS = equipmentsCode.Contains("E1");
                acarsEquipment.DFIS = equipmentsCode.Contains("E2");
                acarsEquipment.PDC = equipmentsCode.Contains("E3");
            }
            return acarsEquipment;
        }

        private static WebServices.GenerateRouteServiceReference.CPDLCEquipment ToCPDLCEquipment(string equipmentsCode)
        {
            var cpdlcEquipment = new WebServices.GenerateRouteServiceReference.CPDLCEquipment();
            if (!string.IsNullOrEmpty(equipmentsCode))
            {
                // Same substring rule as the ACARS helper, one flag for each two-character code.
                cpdlcEquipment.ATNVDLMode2 = equipmentsCode.Contains("J1");
                cpdlcEquipment.FANS1AHFDL = equipmentsCode.Contains("J2");
                cpdlcEquipment.FANS1AVDLModeA = equipmentsCode.Contains("J3");
                cpdlcEquipment.FANS1AVDLMode2 = equipmentsCode.Contains("J4");
                cpdlcEquipment.FANS1ASATCOMINMARSAT = equipmentsCode.Contains("J5");
                cpdlcEquipment.FANS1ASATCOMMTSAT = equipmentsCode.Contains("J6");
                cpdlcEquipment.FANS1ASATCOMIRDIUM = equipmentsCode.Contains("J7");
            }
            return cpdlcEquipment;
        }

        private static WebServices.GenerateRouteServiceReference.RCPEquipment ToRCPEquipment(string equipmentsCode)
        {
            var rcpEquipment = new WebServices.GenerateRouteServiceReference.RCPEquipment();
            if (!string.IsNullOrEmpty(equipmentsCode))
            {
                // Same substring rule, one RCP flag for each code from P1 to P9.
                rcpEquipment.RCP1 = equipmentsCode.Contains("P1");
                rcpEquipment.RCP2 = equipmentsCode.Contains("P2");
                rcpEquipment.RCP3 = equipmentsCode.Contains("P3");
                rcpEquipment.RCP4 = equipmentsCode.Contains("P4");
                rcpEquipment.RCP5 = equipmentsCode.Contains("P5");
                rcpEquipment.RCP6 = equipmentsCode.Contains("P6");
                rcpEquipment.RCP7 = equipmentsCode.Contains("P7");
                rcpEquipment.RCP8 = equipmentsCode.Contains("P8");
                rcpEquipment.RCP9 = equipmentsCode.Contains("P9");
            }
            return rcpEquipment;
        }

        private static WebServices.GenerateRouteServiceReference.RTFEquipment ToRTFEquipment(string equipmentsCode)
        {
            var rtfEquipment = new WebServices.GenerateRouteServiceReference.RTFEquipment();
            if (!string.IsNullOrEmpty(equipmentsCode))
            {
                // Same substring rule for the three RTF codes.
                rtfEquipment.RTFSATCOMINMARSAT = equipmentsCode.Contains("M1");
                rtfEquipment.RTFSATCOMMTSAT = equipmentsCode.Contains("M2");
                rtfEquipment.RTFSATCOMIRDIUM = equipmentsCode.Contains("M3");
            }
            return rtfEquipment;
        }

        private static WebServices.GenerateRouteServiceReference.ADSCapabilities ToADSCapabilities(string equipmentsCode)
        {
            var adsCapabilities = new WebServices.GenerateRouteServiceReference.ADSCapabilities();
            if (!string.IsNullOrEmpty(equipmentsCode))
            {
                adsCapabilities.ADSB1090Out = equipmentsCode.Contains("B1");
                adsCapabilities.ADSB1090InOut = equipmentsCode.Contains("B2");
                adsCapabilities.ADSBUATOut = equipmentsCode.Contains("U1");
                adsCapabilities.ADSBUATInOut = equipmentsCode.Contains("U2");
                adsCapabilities.ADSVDLMode4Out = equipmentsCode.Contains("V1");
                adsCapabilities.ADSVDLMode4OutIn = equipmentsCode.Contains("V2");
                adsCapabilities.ADSCFANS1A = equipmentsCode.Contains("D1");
                // Either of these two codes sets the ADS-C ATN flag. Having neither leaves it at
                // its default rather than setting it to false.
                if (equipmentsCode.Contains("D2") || equipmentsCode.Contains("G1"))
                {
                    adsCapabilities.ADSCATN = true;
                }
            }
            return adsCapabilities;
        }

        private static WebServices.GenerateRouteServiceReference.ModeS ToModeS(string equipmentsCode)
        {
            var modeS = new WebServices.GenerateRouteServiceReference.ModeS();
            if (!string.IsNullOrEmpty(equipmentsCode))
            {
                // The letter checks add to each other. Each present letter only turns flags on, so
                // "EH" sets every flag that either letter sets on its own.
                if (equipmentsCode.Contains("E"))
                {
                    modeS.ModeSCapable = true;
                    modeS.AircraftIdentification = true;
                    modeS.PressureAltitude = true;
                    modeS.ExtendedSquitterADSB = true;
                }
                if (equipmentsCode.Contains("H"))
                {
                    modeS.ModeSCapable = true;
                    modeS.EnhancedSurveillance = true;
                    modeS.AircraftIdentification = true;
                    modeS.PressureAltitude = true;
                }
                if (equipmentsCode.Contains("I"))
                {
                    modeS.ModeSCapable = true;
                    modeS.AircraftIdentification = true;
                }
                if (equipmentsCode.Contains("L"))
                {
                    modeS.ModeSCapable = true;
                    modeS.AircraftIdentification = true;
                    modeS.ExtendedSquitterADSB = true;
                    modeS.PressureAltitude = true;
                    modeS.EnhancedSurveillance = true;
                }
                if (equipmentsCode.Contains("P"))
                {
                    modeS.ModeSCapable = true;
                    modeS.PressureAltitude = true;
                }
                if (equipmentsCode.Contains("S"))
                {
                    modeS.ModeSCapable = true;
                    modeS.AircraftIdentification = true;
                    modeS.PressureAltitude = true;
                }
                if (equipmentsCode.Contains("X"))
                {
                    modeS.ModeSCapable = true;
                }
            }
            return modeS;
        }

        public static List<string> GetAvoidCountries(this IUser user)
        {
            // The configured text is split on commas, and entries that are empty or
            // whitespace-only are dropped but not trimmed. So "ABC,,DEF" gives ["ABC", "DEF"], and
            // " ABC" keeps its leading space.
            string avoidCountries = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(user).Features.AvoidCountryCommaSeparated;

            if (string.IsNullOrEmpty(avoidCountries))
            {
                return new List<string>();
            }

            return avoidCountries.Split(new[] { ',' }).Where(x => !string.IsNullOrWhiteSpace(x)).ToList();
        }

        public static List<string> GetAvoidFIRs(this IUser user)
        {
            // Same splitting as GetAvoidCountries, applied to the configured FIR list.
            string avoidFIRs = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(user).Features.AvoidFIRCommaSeparated;

            if (string.IsNullOrEmpty(avoidFIRs))
            {
                return new List<string>();
            }

            return avoidFIRs.Split(new[] { ',' }).Where(x => !string.IsNullOrWhiteSpace(x)).ToList();
        }

        public static IEnumerable<IEViaNotVia> GetViaNotViaData(EFlightSpecification flightSpec)
        {
            try
            {
                if (m_ViaNotViaAvailable)
                {
                    return SelnoTix.Domain.ASFlight.Mediator.MStandardViaNotViaManager.StaticGetStandardViaNotVia(flightSpec);
                }
                else
                {
                    return new List<IEViaNotVia>();
                }
            }
            catch (Exception e)
            {
                ASLogManager.Instance.GetLogger(typeof(FlightRouteExtensionMethods)).Warning("Exception while loading standard Via/NotVia data", e);
                // The flag is cleared once and then stays cleared for the rest of the process, so
                // later calls skip the manager.
                m_ViaNotViaAvailable = false;
                return new List<IEViaNotVia>();
            }
        }

        public static List<IPoint> GetViaPoints(this IEnumerable<IEViaNotVia> viaNotViaData, NavigationManager navManager)
        {
            if (viaNotViaData == null)
            {
                return new List<IPoint>();
            }

            List<IPoint> viaPoints = new List<IPoint>();

            // Via identifiers from every entry are looked up one by one. Identifiers that cannot
            // be matched to exactly one point are skipped, and duplicates are kept.
            foreach (var item in viaNotViaData.ToList())
            {
                if (item.ViaPointIdentifiers != null)
                {
                    foreach (var viaPointItem in item.ViaPointIdentifiers)
                    {
                        var viaPoint = GetPointByIdentifier(navManager, viaPointItem);
                        if (viaPoint != null)
                        {
                            viaPoints.Add(viaPoint);
                        }
                    }
                }
            }

            return viaPoints;
        }

        public static List<IPoint> GetNotViaPoints(this IEnumerable<IEViaNotVia> viaNotViaData, NavigationManager navManager)
        {
            if (viaNotViaData == null)
            {
                return new List<IPoint>();
            }

            List<IPoint> viaPoints = new List<IPoint>();

            // Same as GetViaPoints, but reads NotViaPointIdentifiers.
            foreach (var item in viaNotViaData.ToList())
            {
                if (item.NotViaPointIdentifiers != null)
                {
                    foreach (var viaPointItem in item.NotViaPointIdentifiers)
                    {
                        var viaPoint = GetPointByIdentifier(navManager, viaPointItem);
                        if (viaPoint != null)
                        {
                            viaPoints.Add(viaPoint);
                        }
                    }
                }
            }

            return viaPoints;
        }

        private static IPoint GetPointByIdentifier(NavigationManager navManager, string pointIdentifier)
        {
            global::SelnoTix.NavigationDatabase.Route.NavigationRepository repo = navManager.Repository;
            if (string.IsNullOrEmpty(pointIdentifier))
            {
                return null;
            }
            string identifier = pointIdentifier;
            string icaoArea = string.Empty;
            // An identifier with a bracketed area is split, so "ABCDE(XY)" is searched as "ABCDE"
            // and area "XY" is used to choose between several matches.
            if (pointIdentifier.Contains("("))
            {
                identifier = pointIdentifier.Substring(0, pointIdentifier.IndexOf("(", System.StringComparison.Ordinal)).Trim();
                if (identifier.Count() > 0)
                {
                    icaoArea = pointIdentifier.Replace(identifier, "").Replace("(", "").Replace(")", "").Trim();
                }
            }

            var pointList = repo.GetAllWaypointsByIdentifier(identifier, true).ToList();
            if (!pointList.Any())
            {
                return null;
            }

            // A single match is returned even when its ICAO area differs from the one given.
            if (pointList.Count == 1)
            {
                return pointList.First();
            }

            // With several matches, exactly one must have the given area, otherwise null. With no
            // area given, several matches are filtered on an empty area string.
            var pointListForIcao = pointList.Where(p => p.ICAO == icaoArea).ToList();
            if (!pointListForIcao.Any()) return null; // Point cannot be identified based on icao code

            return pointListForIcao.Count == 1 ? pointListForIcao.First() : null;
        }

        public static List<IPoint> GetPointsByIdentifier(this NavigationManager navManager, string pointIdentifier)
        {
            global::SelnoTix.NavigationDatabase.Route.NavigationRepository repo = navManager.Repository;
            if (string.IsNullOrEmpty(pointIdentifier))
            {
                // Unlike GetPointByIdentifier, this returns every match. It gives null instead of
                // an empty list when nothing matches or no match has the given area.
                return null;
            }
            string identifier = pointIdentifier;
            string icaoArea = string.Empty;
            if (pointIdentifier.Contains("("))
            {
                identifier = pointIdentifier.Substring(0, pointIdentifier.IndexOf("(", System.StringComparison.Ordinal)).Trim();
                if (identifier.Count() > 0)
                {
                    icaoArea = pointIdentifier.Replace(identifier, "").Replace("(", "").Replace(")", "").Trim();
                }
            }

            var pointList = repo.GetAllWaypointsByIdentifier(identifier, true).ToList();
            if (!pointList.Any())
            { 
                return null;
            }

            if (!string.IsNullOrEmpty(icaoArea))
            {
                var foundListForIcao = pointList.Where(p => p.ICAO == icaoArea).ToList();
                if (!foundListForIcao.Any())
                {
                    return null;
				}
                return foundListForIcao;
			}

			return pointList;
        }

        /// <summary>
        /// Returns a new ATC routestring with the Locked Route Point-Altitude-Time-Notes "/00.00.00 STAY=X(hh:mm)"
        /// Setting null or empty will clear the Stayduration
        /// </summary>
        /// <param name="atcRoute">string</param>
        /// <param name="time">string time format = hh:mm</param>
        /// <returns>a new ATC routestring withe updated Stayduration</returns>
        public static string SetStayDurationInATCRoute(string atcRoute, string time)
        {
            // Passes both arguments straight to the shared route helper and returns its result.
            return SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteHelper.FlightRouteHelper.SetStayDurationInATCRoute(atcRoute, time);
        }
    }
}
