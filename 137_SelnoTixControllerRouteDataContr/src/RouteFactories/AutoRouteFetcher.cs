/*
 * Generates automatic flight routes on a background worker. The constructor hooks a DoWork handler
 * onto the worker inherited from RouteFactory, and that handler unpacks a GenerateRouteArgs into a
 * call to GenerateRoutes. GenerateRoutes gathers inputs from the parent controller and the user's
 * settings: flight specification, runways, flight rules, feature switches, no-use SIDs and STARs,
 * via and not-via points, and FIRs and countries to avoid. It then asks
 * FlightRouteExtensionMethods.GetAutoRoutes for up to m_MaxNumberOfRoutes routes. Zero routes or a
 * failed generation yield an empty collection plus an info message, while an exception yields a
 * null worker result.
 */
using SelnoTix.Controller.RouteDataController.Resources;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.Utility.ASErrorHandling;
using CErrorController;
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;

namespace SelnoTix.Controller.RouteDataController.RouteFactories
{
    public class AutoRouteFetcher : RouteFactory
    {
        /// <summary>
        /// maxNumberOfRoutes is passed straight to GetAutoRoutes as the route count; 5 when the
        /// caller gives none.
        /// </summary>
        public AutoRouteFetcher(ICRouteDataController parent, int maxNumberOfRoutes = 5) : base(parent, SelnoTix.Domain.ASInterfaces.EntityInterfaces.RouteTypeFlags.Auto)
        {
            m_MaxNumberOfRoutes = maxNumberOfRoutes;
            // Subscribing here routes every run of the inherited worker for this instance through
            // routeBackgroundUpdateWorker_DoWork.
            routeBackgroundUpdateWorker.DoWork += routeBackgroundUpdateWorker_DoWork;
        }

        int m_MaxNumberOfRoutes;

        /// <summary>
        /// An argument of any other type leaves e.Result at its default null. A thrown exception is
        /// logged and also gives null. A null result therefore signals failure or a wrong argument,
        /// while an empty collection means generation finished without routes.
        /// </summary>
        private void routeBackgroundUpdateWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            if (e.Argument is GenerateRouteArgs)
            {
                try
                {
                    ObservableCollection<EFlightRoute> generatedRoutes = this.GenerateRoutes(
                        ((GenerateRouteArgs)e.Argument).User,
                        ((GenerateRouteArgs)e.Argument).DepartureAirport,
                        ((GenerateRouteArgs)e.Argument).DestinationAirport,
                        ((GenerateRouteArgs)e.Argument).Flightlevel,
                        ((GenerateRouteArgs)e.Argument).DepartureTime,
                        ((GenerateRouteArgs)e.Argument).Aircraft);

                    e.Result = generatedRoutes;
                }
                catch (Exception arg)
                {
                    ASLogManager.Instance.GetLogger(typeof(AutoRouteFetcher)).WarningFormat("Error while fetching auto routes: {0}", arg);
                    e.Result = null;
                }
            }
        }

        /// <summary>
        /// Generates all the auto routes.
        /// </summary>
        /// <returns>The routes.</returns>
        private ObservableCollection<EFlightRoute> GenerateRoutes(ASInterfaces.UserInterfaces.IUser user,
            EAirport departureAirport, EAirport destinationAirport, int flightLevel, DateTime departureTime, Domain.Aircraft.EAircraft aircraft)
        {
            ObservableCollection<EFlightRoute> result = new ObservableCollection<EFlightRoute>();
            // The as cast yields null when the parent's specification is some other type. The next
            // call then throws, and the DoWork handler turns that into a null result.
            EFlightSpecification flightSpecification = Parent.FlightSpecification as EFlightSpecification;
            var userSettings = ASConfiguration.EApplication.GenericInstance.UserInstance(user).UserSettings;
            var flightRules = Parent.GetFlightRules();

            // An unset runway is passed on as an empty identifier, so the SID/STAR specification
            // is built without that runway.
            var departureRwyId = Parent.DepartureRunway == null ? "" : Parent.DepartureRunway.Identifier;
            var destinationRwyId = Parent.DestinationRunway == null ? "" : Parent.DestinationRunway.Identifier;
            var sidstarCalcCpecification = flightSpecification.GetSidStarCalculationSpecification(departureRwyId, destinationRwyId);

            var config = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(user);
            // The three feature switches are copied onto the SID/STAR specification before it
            // reaches GetAutoRoutes, so they must be set here rather than after the call.
            sidstarCalcCpecification.ShouldAlwaysConnectApproachesToStars = config.Features.ShouldAlwaysConnectApproachesToStarsBool;
            sidstarCalcCpecification.ShouldAddApproachEnrouteTransitionsToSTARList = config.Features.AllowUsingEnrouteTransitionApproachesInsteadOfSTARsBool;
            sidstarCalcCpecification.ShouldUseMissedApproachForAlternateRoutes = config.Features.ShouldUseMissedApproachForAlternateRoutesBool;


            var allNoUseSidEntries = GetAllNoUseSidsForUser(user);
            var allNoUseStarEntries = GetAllNoUseStarsForUser(user);
            var viaPoints = GetViaPoints();
            var notPoints = GetNotViaPoints();
            // CALVELIA optimises by air distance, otherwise routes are ranked by distance.
            string flightProfile = "Distance";

            // Example: a user with IsCALVELIA set sends "CALVELIA"; every other user sends
            // "Distance".
            if (userSettings.IsCALVELIA)
            {
                flightProfile = "CALVELIA";
            }

            var avoidFirs = FlightRouteExtensionMethods.GetAvoidFIRs(user);
            var avoidCountries = FlightRouteExtensionMethods.GetAvoidCountries(user);

            // The no-use lists are indexed by airport identifier: SIDs by the departure airport,
            // STARs by the destination.
            var autoRoutes = FlightRouteExtensionMethods.GetAutoRoutes(m_MaxNumberOfRoutes, ERouteSource.AutoRouteSource,
                flightSpecification, departureAirport, destinationAirport, flightRules, flightLevel, flightProfile, false, sidstarCalcCpecification,
                allNoUseSidEntries[departureAirport.Identifier], allNoUseStarEntries[destinationAirport.Identifier],
                viaPoints, notPoints, avoidFirs, avoidCountries);

            if (autoRoutes.Success)
            {
                // Success with no routes is reported as an info message tagged with the flight
                // specification's id, and the empty collection is returned.
                if (!autoRoutes.DynamicRoutes.Any())
                {
                    CErrorController.CInfoErrorController.Instance.SendMessage(CErrorController.CInfoErrorController.ErrorLevel.INFO,
                                TextResources.AutoRouteFetcher_RouteServiceResponse_ZeroRoutes,
                                Parent.FlightSpecification.UniqueId);

                    return result;
                }

                // Each route is given the flight rules and passed through the parent's SID/STAR
                // pruning before it is added, so every returned route has both applied.
                foreach (var route in autoRoutes.DynamicRoutes)
                {
                    route.FlightRules = flightRules;
                    Parent.RemoveInappropriateSidStarForRoute(route);
                    result.Add(route);
                }
            }
            else
            {
                // The message is the base text plus the parent's destination description. For a
                // specification whose rules have short name "V", the VFR hint is appended instead
                // of the error text. Otherwise the error text is appended only when it is
                // non-empty.
                string errorMessage = Domain.ASFlight.Ressources.Strings.AutoRouteFactoryError_CouldNotGenerateAutoRoutesTo + " " + Parent.WhereDoTheRoutesGoTo + ".";
                if (flightSpecification.FlightRules.ShortName.Equals("V"))
                {
                    errorMessage += Environment.NewLine + Domain.ASFlight.Ressources.Strings.AutoRouteFactoryError_CouldNotGenerateAutoRoutesTo_FlightRules_VFR;
                }
                else if (!string.IsNullOrEmpty(autoRoutes.ErrorText))
                {
                    errorMessage += Environment.NewLine + "Error text: " + autoRoutes.ErrorText;
                }

                CErrorController.CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.INFO,
                    errorMessage, Parent.FlightSpecification.UniqueId);

                // The log entry always carries autoRoutes.ErrorText, even for VFR flights where
                // the user message leaves it out.
                ASLogManager.Instance.GetLogger(typeof(AutoRouteFetcher)).WarningFormat(Domain.ASFlight.Ressources.Strings.AutoRouteFactoryError_CouldNotGenerateAutoRoutesTo + " "
                    + Parent.WhereDoTheRoutesGoTo + ": " + autoRoutes.ErrorText);
            }

            return result;
        }

        public override bool UsesBackgroundGeneration
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Same source value that GenerateRoutes passes to GetAutoRoutes.
        /// </summary>
        protected ERouteSource GetRouteSource()
        {
            return ERouteSource.AutoRouteSource;
        }
    }
}
