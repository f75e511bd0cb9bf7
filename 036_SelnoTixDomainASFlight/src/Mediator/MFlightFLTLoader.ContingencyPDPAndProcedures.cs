using SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver;
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASInterfaces.NavLookup;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Route_entities;
using SelnoTix.Domain.Crew.Entity;
using SelnoTix.Legacy.Navigation;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Time;
using SelnoTix.Utility.TalnoRex;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.NavigationDatabase.Route;
using System;
using System.Collections.Generic;
using System.Linq;
using NavLookup;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using System.Diagnostics;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.Speed;
using SelnoTix.Utility.ASUnits.Length;
#if ALTERNATES
using SelnoTix.Business.Logic.Aviation.Alternates;
#endif
using System.Drawing;
using SelnoTix.Domain.ASRoute.Entity;
using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;
using ConfigurationUtilities;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Domain.ASFlight.FlightSpecificationErrorHandling;
namespace SelnoTix.Domain.ASFlight.Mediator
{
    public partial class MFlightFLTLoader
    {
        private void InitializeRCFFuelSettings(EFlightSpecification flightSpec, FLTFile flt)
        {
            if (flightSpec == null)
            {
                return;
            }

            if (flightSpec.RcfSettings == null)
            {
                flightSpec.RcfSettings = new RcfSettings();
            }

            int RCFFuelDPDestPercentage = 0;
            int RCFFuelDepRCFDest2Percentage = 0;
            int RCFFuelDepDest2IfERAEnabledPercentage = 0;
            int RCFFuelDEST2ALTNPercentage = 0;
            bool haveRCFSettingsBeenSpecified = false;

            if (!String.IsNullOrEmpty(flt.RCFFuelDPDest))
            {
                haveRCFSettingsBeenSpecified = true;
                if (!Int32.TryParse(flt.RCFFuelDPDest, out RCFFuelDPDestPercentage))
                {
                    ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).WarningFormat("Unable to parse RCF fuel DP-DEST percentage string: {0}", flt.RCFFuelDPDest);
                }
            }
            else
            {
                ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).Warning("No RCF fuel DP-DEST percentage specified");
            }

            if (!String.IsNullOrEmpty(flt.RCFFuelDepRCFDest2))
            {
                haveRCFSettingsBeenSpecified = true;
                if (!Int32.TryParse(flt.RCFFuelDepRCFDest2, out RCFFuelDepRCFDest2Percentage))
                {
                    ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).WarningFormat("Unable to parse RCF fuel DEP-DEST2 percentage string: {0}", flt.RCFFuelDepRCFDest2);
                }
            }
            else
            {
                ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).Warning("No RCF fuel DEP-DEST2 percentage specified");
            }

            if (!String.IsNullOrEmpty(flt.RCFFuelDepDest2IfERAEnabled))
            {
                haveRCFSettingsBeenSpecified = true;
                if (!Int32.TryParse(flt.RCFFuelDepDest2IfERAEnabled, out RCFFuelDepDest2IfERAEnabledPercentage))
                {
                    ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).WarningFormat("Unable to parse RCF fuel DEP-DEST2 (if ERA Enabled) percentage string: {0}", flt.RCFFuelDepDest2IfERAEnabled);
                }
            }
            else
            {
                ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).Warning("No RCF fuel DEP-DEST2 (if ERA Enabled) percentage specified");
            }

            if (!String.IsNullOrEmpty(flt.RCFFuelDEST2ALTN))
            {
                haveRCFSettingsBeenSpecified = true;
                if (!Int32.TryParse(flt.RCFFuelDEST2ALTN, out RCFFuelDEST2ALTNPercentage))
                {
                    ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).WarningFormat("Unable to parse RCF fuel DEST2-ALTN percentage string: {0}", flt.RCFFuelDEST2ALTN);
                }
            }
            else
            {
                ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).Warning("No RCF fuel DEST2-ALTN percentage specified");
            }

            flightSpec.RcfSettings.RCFFuelDPDestPercentage = RCFFuelDPDestPercentage;
            flightSpec.RcfSettings.RCFFuelDepRCFDest2Percentage = RCFFuelDepRCFDest2Percentage;
            flightSpec.RcfSettings.RCFFuelDepDest2IfERAEnabledPercentage = RCFFuelDepDest2IfERAEnabledPercentage;
            flightSpec.RcfSettings.RCFFuelDEST2ALTNPercentage = RCFFuelDEST2ALTNPercentage;

            if (haveRCFSettingsBeenSpecified)
            {
                flightSpec.RcfSettings.IsERAAirportRequired = flt.IsRCFERAAirportRequired;
            } else
            {
                flightSpec.RcfSettings.IsERAAirportRequired = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(flightSpec.User).Features.IsRCFERAAirportRequiredBool;
            }

            flightSpec.RcfSettings.IsRCFERAFlight = flt.IsRCFERAFlight;

            flightSpec.RcfSettings.HaveSettingsBeenInitialized = true;
        }

        private void InitializeContingencyFuelSettings(EFlightSpecification flightSpec, FLTFile flt)
        {
            if (flightSpec == null)
            {
                return;
            }

            if (flightSpec.ContingencyFuelSettings == null)
            {
                flightSpec.ContingencyFuelSettings = new ContingencyFuelSettings();
            }

            int ContingencyFuelDepDestPercentage = 0;
            int ContingencyFuelDepDestIfERAEnabledPercentage = 0;
            int ContingencyFuelDestAltPercentage = 0;
            bool haveContingencySettingsBeenSpecified = false;
            if (!String.IsNullOrEmpty(flt.ContingencyFuelDepDest))
            {
                haveContingencySettingsBeenSpecified = true;
                if (!Int32.TryParse(flt.ContingencyFuelDepDest, out ContingencyFuelDepDestPercentage))
                {
                    ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).WarningFormat("Unable to parse contingency fuel DEP-DEST percentage string: {0}", flt.ContingencyFuelDepDest);
                }
            }
            else
            {
                ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).Warning("No contingency fuel DEP-DEST percentage specified");
            }

            if (!String.IsNullOrEmpty(flt.ContingencyFuelDepDestIfERAEnabled))
            {
                haveContingencySettingsBeenSpecified = true;
                if (!Int32.TryParse(flt.ContingencyFuelDepDestIfERAEnabled, out ContingencyFuelDepDestIfERAEnabledPercentage))
                {
                    ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).WarningFormat("Unable to parse contingency fuel DEP-DEST (if ERA Enabled) percentage string: {0}", flt.ContingencyFuelDepDestIfERAEnabled);
                }
            }
            else
            {
                ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).Warning("No contingency fuel DEP-DEST (if ERA Enabled) percentage specified");
            }

            if (!String.IsNullOrEmpty(flt.ContingencyFuelDESTALTN))
            {
                haveContingencySettingsBeenSpecified = true;
                if (!Int32.TryParse(flt.ContingencyFuelDESTALTN, out ContingencyFuelDestAltPercentage))
                {
                    ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).WarningFormat("Unable to parse contingency fuel DEST-ALTN(s) percentage string: {0}", flt.ContingencyFuelDESTALTN);
                }
            }
            else
            {
                ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).Warning("No contingency fuel DEST-ALTN(s) percentage specified");
            }

            flightSpec.ContingencyFuelSettings.ContingencyFuelDepDestPercentage = ContingencyFuelDepDestPercentage;
            flightSpec.ContingencyFuelSettings.ContingencyFuelDepDestIfERAEnabledPercentage = ContingencyFuelDepDestIfERAEnabledPercentage;
            flightSpec.ContingencyFuelSettings.ContingencyFuelDestAltPercentage = ContingencyFuelDestAltPercentage;

            if (haveContingencySettingsBeenSpecified)
            {
                flightSpec.ContingencyFuelSettings.IsERAAirportRequired = flt.IsERAAirportRequired;
            }
            else
            {
                flightSpec.ContingencyFuelSettings.IsERAAirportRequired = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(flightSpec.User).Features.IsERAAirportRequiredBool;
            }
            flightSpec.ContingencyFuelSettings.HaveSettingsBeenInitialized = true;
        }

        private bool ShouldApproachBeFoundFromFltApproachId(IAirport destinationAirport, EFlightRoute flightRoute, string approachPathIdentifier = "")
        {
            if (destinationAirport == null || flightRoute == null)
            {
                return false;
            }

            if (flightRoute.Approach == null)
            {
                return true;
            }

            if (!string.IsNullOrEmpty(approachPathIdentifier) && flightRoute.Approach.Path.Identifier != approachPathIdentifier)
            {
                return true;
            }

            if (flightRoute.STAR != null && flightRoute.Approach.RunwayIdentifier != flightRoute.STAR.RunwayIdentifier)
            {
                return true;
            }

            return false;
        }

        private void SetResolvedRoute(EFlightSpecification flightSpec, EFlightRoute flightRoute)
        {
            if (flightSpec == null)
            {
                return;
            }

            var navLookup = GetNavLookup(flightSpec.DepartureTime, flightSpec.User);
            if (flightRoute == null || navLookup == null)
            {
                return;
            }
            
            var sidStarInfo = new SidStarInfo { SidStrategy = SidStarStrategyType.Default, StarStrategy = SidStarStrategyType.Default };
            var atcRouteResolverManager = new ATCRouteResolverManager(navLookup);

            string atcRoute = string.Empty;;
            try
            {
                atcRoute = flightRoute.ATCRouteWithoutSIDSTAR;
                IATCRouteResolverResult resolvedRoute = atcRouteResolverManager.ResolveAtcRoute(flightRoute.DepartureAirport.Airport.Identifier, flightRoute.DestinationAirport.Airport.Identifier, atcRoute, flightRoute.FlightLevel, sidStarInfo);
                IEnumerable<EAirspace> firList = atcRouteResolverManager.GetFirListFromResolvedRoute(flightSpec.DepartureTime, resolvedRoute);

                flightRoute.SetResolvedAtcRoute(resolvedRoute.ResolvedRoute, firList);
            }
            catch (Exception e)
            {
                ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).Debug($"ATC route {atcRoute} could not be resolved.", e);
            }
        }

        private IPPS8NavLookupService GetNavLookup(DateTime dateTime, global::ASInterfaces.UserInterfaces.IUser user)
        {
            return NavLookupService.Instance(dateTime, user);
        }
        
        private bool SetLocalTimeForAirports(EFlightSpecification flightSpec)
        {
            bool allAirportsHaveResolvedSunTimes = false;
            if (ConfigurationUtilities.ConfigurationHelper.GetConfiguration(flightSpec.User).Features.LocalTimeOnBool)
            {
                if (!flightSpec.DepartureLocalTime.Succes || !flightSpec.DestintationLocalTime.Succes || (flightSpec.ALT1 != null && !flightSpec.ALT1LocalTime.Succes) || (flightSpec.ALT2 != null && !flightSpec.ALT2LocalTime.Succes))
                {
                    allAirportsHaveResolvedSunTimes = true;
                }
            }
            return allAirportsHaveResolvedSunTimes;
        }

        private void InitializePDPPlanning(FLTFile FLT, EFlightSpecification flightSpec, ref FlightSpecificationErrorResult errorResult)
        {
            flightSpec.IsPDPPlanningFlight = FLT.IsPDPFlight;

            if(!flightSpec.IsPDPPlanningFlight)
            {
                return;
            }

            #region PDP Route planning
            if (!string.IsNullOrEmpty(FLT.PDPAlternate))
            {
                var alternate = GetAirportManagerInstance(flightSpec.DepartureTime).GetAirportByICAO(FLT.PDPAlternate);;
                if (alternate == null)
                {
                    throw new ASFlightException(string.Format("PDP Alternate Airport: {0} not found", FLT.PDPAlternate), SeverityLevel.Error);
                }
                flightSpec.PDPEnrouteAlternateAirport = alternate;
            }

            if (!string.IsNullOrEmpty(FLT.PDPPoint))
            {
                flightSpec.PDPPoint = GetPDPPoint(flightSpec, FLT.PDPPoint, FLT.PDPPointLat, FLT.PDPPointLon, FLT.PDPRoutePointIndex);
            }

            if (!string.IsNullOrEmpty(FLT.PDPATCRoute))
            {
                var pdpRoute = flightSpec.PDPFlightRouteController.CreatePDPRoute(new Entity.FlightSpecification.FlightRules.EInstrumentalFlightRules(), FLT.PDPATCRoute, FLT.PDPPoint);
                flightSpec.SetFlightLevelPDP(flightSpec.Flightlevel, EFlightLevelSource.PDPPlanning);
                pdpRoute.FlightLevel = flightSpec.Flightlevel;

                if (!string.IsNullOrEmpty(FLT.PDPTripFuel))
                {
                    if (pdpRoute.PDPFuelPackage == null)
                    {
                        pdpRoute.PDPFuelPackage = new EPDPFuelPackage();
                    }
                    double lbs = PPSNumbers.ParsePPSDouble(FLT.PDPTripFuel, 0d);
                    pdpRoute.PDPFuelPackage.TripFuel = ASMass.Create(lbs, new Pound());
                }

                if (!string.IsNullOrEmpty(FLT.PDPTripTime))
                {
                    if (pdpRoute.PDPTimePackage == null)
                    {
                        pdpRoute.PDPTimePackage = new EPDPTimePackage();
                    }
                    int.TryParse(FLT.PDPTripTime, out int mins);
                    pdpRoute.PDPTimePackage.TripTime = ASTime.Create(mins, new Minute());
                }
                flightSpec.PDPRoute = pdpRoute;
            }
            #endregion
        }

        private Entity.FlightSpecification.PDPPoint GetPDPPoint(EFlightSpecification flightSpec, string pdpPoint, string pdpPointLat, string pdpPointLon, string pdpRoutePointIndex)
        {

            // Try to see if Lat/Lon has been specified.
            ISphericalCoordinate coordinate = null;
            if (!string.IsNullOrEmpty(pdpPointLat) && !string.IsNullOrEmpty(pdpPointLon))
            {
                double latResult = PPSNumbers.ParsePPSDouble(pdpPointLat, 0d);
                double lonResult = PPSNumbers.ParsePPSDouble(pdpPointLon, 0d);
                if (Math.Abs(latResult) > double.Epsilon && Math.Abs(lonResult) > double.Epsilon)
                {
                    coordinate = new ASSphereCoord2D(latResult, lonResult);
                }
            }

            if (clsPosition.IsPosition(pdpPoint))
            {
                if (coordinate == null)
                {
                    var position = clsPosition.GetPositionFromString(pdpPoint);
                    if (position != null && (!(Math.Abs(position.Latitude) < double.Epsilon) || !(Math.Abs(position.Longitude) < double.Epsilon)))
                    {
                        coordinate = new ASSphereCoord2D(position.Latitude, position.Longitude);
                    }
                }

                if (coordinate == null)
                {
                    throw new Exception(string.Format("Error getting PNR Point. Could not parse position from PNR Point: {0}", pdpPoint));
                }

                int index = 0;
                if (!string.IsNullOrEmpty(pdpRoutePointIndex) && int.TryParse(pdpRoutePointIndex, out int idxResult))
                {
                    index = idxResult;
                }

                EPoint customPoint = new EPoint(-1, coordinate.Latitude, coordinate.Longitude, string.Empty, string.Empty, pdpPoint, string.Empty, "0", string.Empty, pdpPoint);
                return new Entity.FlightSpecification.PDPPoint()
                {
                    Point = customPoint,
                    RoutePointIndex = index
                };
            }
            else
            {
                IPoint point = null;
                if (coordinate == null)
                {
                    List<IPoint> points = GetNAVDataHelper(flightSpec.DepartureTime).GetAllWaypointsByIdentifier(pdpPoint).ToList();

                    if (!points.Any())
                    {
                        throw new Exception(string.Format("Error getting PNR Point. PNR Point with identifier: {0} not found in the NAV database", pdpPoint));
                    }

                    if (points.Count() > 1)
                    {
                        throw new Exception(string.Format("Error getting PNR Point. Cannot resolve PNR Point with identifier: {0} - multiple NAV aids with this identifier found in the NAV database", pdpPoint));
                    }

                    point = points.First();
                }
                else {
                    point = GetNAVDataHelper(flightSpec.DepartureTime).FindClosestWaypoint(pdpPoint, new clsPosition(coordinate.Latitude, coordinate.Longitude));
                }

                if (point == null)
                {
                    throw new Exception(string.Format("Error getting PNR Point. PNR Point with identifier: {0} and position: {1} not found in the NAV database", pdpPoint, new clsPosition(coordinate.Latitude, coordinate.Longitude).ToString(clsPosition.PositionFormats.DecimalDegrees)));
                }

                return new Entity.FlightSpecification.PDPPoint()
                {
                    Point = point
                };
            }
        }
        private bool ShouldIncludeSIDInATCRoute(EFlightSpecification flightSpec)
        {
            IEAdditionalAirportInfo departureAirportBriefDocInfo = AdditionalAirportInformationManager.GetAdditionalAirportInfoByAirportICAOCode(flightSpec.DepartureAirport.Identifier);
            if (departureAirportBriefDocInfo != null && departureAirportBriefDocInfo.ShouldUseSIDSTARInATC)
            {
                return true;
            }
            return false;
        }


        private bool ShouldIncludeSTARInATCRoute(EFlightSpecification flightSpec)
        {
            IEAdditionalAirportInfo destinationAirportBriefDocInfo = AdditionalAirportInformationManager.GetAdditionalAirportInfoByAirportICAOCode(flightSpec.DestinationAirport.Identifier);
            if (destinationAirportBriefDocInfo != null && destinationAirportBriefDocInfo.ShouldUseSIDSTARInATC)
            {
                return true;
            }
            return false;
        }
        public void Clean()
        {
            if (m_aircraftRepository != null)
            {
                m_aircraftRepository.Clean();
            }

            if (m_CrewRepository != null)
            {
                ((IMGenericRepository<string, ICrewMember>)m_CrewRepository).Clean();
            }
        }

        private ISidStarWrapper GetSID(EFlightSpecification flightSpec, string sidId, string runwayIdentifier)
        {
            return GetSID(flightSpec.DepartureAirport, flightSpec.DepartureTime, flightSpec.FlightRoute, sidId, runwayIdentifier);
        }

        private ISidStarWrapper GetSID(IAirport departureAirport, DateTime departureTime, EFlightRoute route, string sidId, string runwayIdentifier)
        {
            ISidStarWrapper sid = null;
            if (!string.IsNullOrEmpty(sidId))
            {
                sid = FlightRouteExtensionMethods.GetSID(departureAirport, departureTime, route, sidId, runwayIdentifier);
            }
            return sid;
        }

        private IMissedApproachWrapper GetMissedApproach(IAirport departureAirport, DateTime departureTime, string missedApproachId, string runwayIdentifier)
        {
            string airportICAO = departureAirport.Identifier;
            DateTime flightDateTime = (departureTime > DateTime.MinValue) ? departureTime : DateTime.UtcNow;
            EAirport airport = NavigationDataManagerAccessor.Instance(flightDateTime).Repository.Airports.FirstOrDefault(a => a.Identifier == airportICAO);
            IRunway runway = null;
            if (!string.IsNullOrEmpty(runwayIdentifier))
            {
                runway = airport.Runways.FirstOrDefault(r => r.Identifier == runwayIdentifier);
            }
            return Converter.GetMissedApproachListForAirport(airport, flightDateTime, runway).SingleOrDefault(m => m.Identifier == missedApproachId);
        }

        private ISidStarWrapper GetSTAR(EFlightSpecification flightSpec, string starId, string runwayIdentifier)
        {
            var arrivalTime = (flightSpec.EstimatedArrivalTime != DateTime.MinValue) ? flightSpec.EstimatedArrivalTime : flightSpec.DepartureTime;
            return GetSTAR(flightSpec.DestinationAirport, arrivalTime, flightSpec.FlightRoute, starId, runwayIdentifier);
        }

        private ISidStarWrapper GetSTAR(IAirport destinationAirport, DateTime arrivalTime, EFlightRoute route, string starId, string runwayIdentifier)
        {
            ISidStarWrapper star = null;
            if (!string.IsNullOrEmpty(starId))
            {
                star = FlightRouteExtensionMethods.GetSTAR(destinationAirport, arrivalTime, route, starId, runwayIdentifier);
            }
            return star;
        }

        private ISidStarWrapper GetApproach(EFlightSpecification flightSpec, ISidStarWrapper star, bool shouldAlwaysConnectApproachesToStars, string approachId = "", string runwayIdentifier = "", bool shouldGetLongestApproach = true, string approachPathIdentifier = "")
        {
            var arrivalTime = (flightSpec.EstimatedArrivalTime != DateTime.MinValue) ? flightSpec.EstimatedArrivalTime : flightSpec.DepartureTime;
            return GetApproach(flightSpec.DestinationAirport, arrivalTime, flightSpec.FlightRoute, star, shouldAlwaysConnectApproachesToStars, approachId, runwayIdentifier, shouldGetLongestApproach, approachPathIdentifier);
        }

        private ISidStarWrapper GetApproach(IAirport destinationAirport, DateTime arrivalTime, EFlightRoute route, ISidStarWrapper star, bool shouldAlwaysConnectApproachesToStars, string approachId = "", string runwayIdentifier = "", bool getLongestApproach = true, string approachPathIdentifier = "")
        {
            return FlightRouteExtensionMethods.GetApproach(destinationAirport, arrivalTime, route, star, shouldAlwaysConnectApproachesToStars, approachId, runwayIdentifier, getLongestApproach, approachPathIdentifier);
        }

        private void InitializeAircraftConfiguration(FLTFile FLT, EFlightSpecification flightSpec, IERecalcFlightSpecification recalcFlight, ref FlightSpecificationErrorResult errorResult)
        {
            if (!string.IsNullOrEmpty(FLT.AircraftConfiguration) || recalcFlight != null)
            {
                int configFromFLT;
                var success = true;
                if (recalcFlight != null && recalcFlight.AircraftConfiguration != -1)
                {
                    configFromFLT = recalcFlight.AircraftConfiguration;
                }
                else
                {
                    success = Int32.TryParse(FLT.AircraftConfiguration, out configFromFLT);
                }

                if (success)
                {
                    var config = (flightSpec.AircraftType as EAircraftType).ConfigurationList.Where(c => c.Id == configFromFLT).FirstOrDefault();

                    if (config != null)
                    {
                        (flightSpec.AircraftState as EAircraftState).CurrentConfiguration = config;
                    }
                    else {
                        ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).WarningFormat("Unable to find aircraft M&B configuration with ID {0}", configFromFLT);
                    }
                    return;
                }
            }
            else
            {
                var aircraftConfigWithHighestPayload = GetAircraftConfigurationFromStandardAircraftConfiguration(flightSpec);

                if (aircraftConfigWithHighestPayload != null)
                {
                    flightSpec.AircraftState.CurrentConfiguration = aircraftConfigWithHighestPayload;
                }
            }

        }
    }
}
