/*
 * Registrations live in the Unity container shared with GarneRixWebService. Each Register builds
 * its specification once, so app settings are read at registration time. Each Get resolves a fresh
 * factory, because RegisterType without a lifetime manager is transient, and registering again for
 * the same interface replaces the earlier mapping. The routes fetcher is the exception: it keeps
 * only an address string in a static field. The runway analysis GarneRix pair forwards to that
 * library's own facade.
 */
using System;
using System.Configuration;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.Interfaces.WebConfigurations;
using SelnoTix.Foundation.ASWebServices.WebServiceFactory;
using Unity;
using Unity.Injection;

namespace SelnoTix.Foundation.ASWebServices
{
    /// <summary>
    /// The suite's way to its back-end services: RegisterXxxService registers the factory of a
    /// service for an endpoint (the given URL, else the app setting XxxServiceEndpointAddress), and
    /// GetXxxService returns a ready client of the registered service. Get throws if Register has
    /// not run.
    /// </summary>
    public static class WebServiceFactoryFacade
    {
        // The binding reads TimeOut as milliseconds.
        internal const double DefaultTimeOutInMilliseconds = 60000;

        /// <summary>
        /// Resolves the endpoint now and binds the factory's constructor to that one specification
        /// object, so every factory Unity builds for TFactoryInterface shares it. For example,
        /// Register&lt;ITokenServiceFactory, TokenServiceFactory&gt;(null,
        /// "TokenServiceEndpointAddress", "Token") reads that setting once. Changing the setting
        /// later has no effect until Register runs again.
        /// </summary>
        private static void Register<TFactoryInterface, TFactory>(string url, string appSettingKey, string serviceName)
            where TFactory : TFactoryInterface
        {
            // Throws before anything is registered when no URL can be found, so a failed Register
            // leaves any earlier mapping for the interface in place.
            var serviceSpecification = CreateSpecification(url, appSettingKey, serviceName);

            // InjectionConstructor with a value makes Unity call the constructor whose single
            // parameter accepts that value. TFactory therefore needs such a constructor, or
            // resolving it fails.
            WebServiceFactoryContainer.WebServiceFactories.RegisterType<TFactoryInterface, TFactory>(new InjectionConstructor(serviceSpecification));
        }

        /// <summary>
        /// Chooses the url argument if it is non-empty, else the app setting named appSettingKey,
        /// and always sets the timeout to DefaultTimeOutInMilliseconds. For example, url null with
        /// the setting absent and serviceName "MEL data" throws System.Exception with the message
        /// "The URL for the MEL data Service is missing".
        /// </summary>
        internal static WebServiceSpecification.WebServiceSpecification CreateSpecification(string url, string appSettingKey, string serviceName)
        {
            var urlToUse = url;
            // An empty string counts as missing, the same as null, so passing "" falls back to the
            // setting.
            if (string.IsNullOrEmpty(urlToUse))
            {
                urlToUse = ConfigurationManager.AppSettings[appSettingKey];
                if (string.IsNullOrEmpty(urlToUse))
                    throw new Exception(string.Format("The URL for the {0} Service is missing", serviceName));
            }

            // Builds a new specification object on each call, so separate Register calls never
            // share one.
            return new WebServiceSpecification.WebServiceSpecification { Url = urlToUse, TimeOut = DefaultTimeOutInMilliseconds };
        }

        /// <summary>
        /// Resolve throws if TFactoryInterface has no registration, since Unity cannot construct an
        /// interface. With the default transient lifetime, each call builds a new factory.
        /// </summary>
        private static TFactoryInterface Factory<TFactoryInterface>()
        {
            return WebServiceFactoryContainer.WebServiceFactories.Resolve<TFactoryInterface>();
        }

        /// <summary>
        /// Forwards to GarneRixWebService's facade and returns its bool unchanged. A null or empty
        /// iUrl is passed on as is.
        /// </summary>
        public static bool RegisterRunwayAnalysisGarneRixService(string iUrl = null)
        {
            return GarneRixWebService.WebServiceFactoryFacade.RegisterRunwayAnalysisGarneRixService(iUrl);
        }

        /// <summary>
        /// The credentials go straight to the GarneRixWebService facade; nothing here checks them.
        /// </summary>
        public static GarneRixWebService.Interfaces.IRunwayAnalysisGarneRixService GetRunwayAnalysisGarneRixService(string userName, string passWord)
        {
            return GarneRixWebService.WebServiceFactoryFacade.GetRunwayAnalysisGarneRixService(userName, passWord);
        }

        public static void RegisterControlPanelService(string url = null)
        {
            // Most Register and Get pairs below follow this shape: the setting key names the
            // fallback endpoint, and the last argument appears only in the missing-URL message.
            Register<IControlPanelServiceFactory, ControlPanelServiceFactory>(url, "ControlPanelServiceEndpointAddress", "ControlPanel");
        }

        public static IControlPanelService GetControlPanelService()
        {
            // Resolves a newly built factory on every call and asks it for the service.
            return Factory<IControlPanelServiceFactory>().GetControlPanelService();
        }

        public static void RegisterCrewBriefingUserService(string url = null)
        {
            Register<ICrewBriefingUserServiceFactory, CrewBriefingUserServiceFactory>(url, "CrewBriefingUserServiceEndpointAddress", "CrewBriefingUser");
        }

        public static ICrewBriefingUserService GetCrewBriefingUserService()
        {
            return Factory<ICrewBriefingUserServiceFactory>().GetCrewBriefingUserService();
        }

        public static void RegisterCustomerCodeService(string url = null)
        {
            Register<ICustomerCodeServiceFactory, CustomerCodeServiceFactory>(url, "CustomerCodeServiceEndpointAddress", "CustomerCode");
        }

        public static ICustomerCodeService GetCustomerCodeService()
        {
            return Factory<ICustomerCodeServiceFactory>().GetCustomerCodeService();
        }

        public static void RegisterTokenService(string url = null)
        {
            Register<ITokenServiceFactory, TokenServiceFactory>(url, "TokenServiceEndpointAddress", "Token");
        }

        public static ITokenService GetTokenService()
        {
            return Factory<ITokenServiceFactory>().GetTokenService();
        }

        public static void RegisterErrorFeedbackService(string url = null)
        {
            Register<IErrorFeedbackServiceFactory, ErrorFeedbackServiceFactory>(url, "ErrorFeedbackServiceEndpointAddress", "ErrorFeedback");
        }

        public static IErrorFeedbackService GetErrorFeedbackService()
        {
            return Factory<IErrorFeedbackServiceFactory>().GetErrorFeedbackService();
        }

        public static void RegisterWebConfigurationsService(string url = null)
        {
            // The setting key here is WebConfigurationsEndpointAddress, without the word Service
            // that every other key in this class carries.
            Register<IWebConfigurationsServiceFactory, WebConfigurationsServiceFactory>(url, "WebConfigurationsEndpointAddress", "Web configurations");
        }

        public static IWebConfigurationsService GetWebConfigurationsService()
        {
            return Factory<IWebConfigurationsServiceFactory>().GetWebConfigurationsService();
        }

        public static void RegisterPPSToCrewBriefingService(string url = null)
        {
            Register<IPPSToCrewBriefingServiceFactory, PPSToCrewBriefingServiceFactory>(url, "PPSToCrewBriefingServiceEndpointAddress", "PPSToCrewBriefing");
        }

        public static IPPSToCrewBriefingService GetPPSToCrewBriefingService()
        {
            return Factory<IPPSToCrewBriefingServiceFactory>().GetPPSToCrewBriefingService();
        }

        public static void RegisterRSChartsService(string url = null)
        {
            Register<IRSChartsServiceFactory, RSChartsServiceFactory>(url, "RSChartsServiceEndpointAddress", "RSCharts");
        }

        public static IRSChartsService GetRSChartsService()
        {
            return Factory<IRSChartsServiceFactory>().GetRSChartsService();
        }

        public static void RegisterFlightInfoPDFService(string url = null)
        {
            Register<IFlightInfoPDFServiceFactory, FlightInfoPDFServiceFactory>(url, "FlightInfoPDFServiceEndpointAddress", "FlightInfoPDF");
        }

        public static IFlightInfoPDFService GetFlightInfoPDFService()
        {
            return Factory<IFlightInfoPDFServiceFactory>().GetFlightInfoPDFService();
        }

        public static void RegisterEROPSAltsSpecifierService(string url = null)
        {
            Register<IEROPSAltsSpecifierServiceFactory, EROPSAltsSpecifierServiceFactory>(url, "EROPSAltsSpecifierServiceEndpointAddress", "EROPS alternates");
        }

        public static IEROPSAltsSpecifierService GetEROPSAltsSpecifierService()
        {
            return Factory<IEROPSAltsSpecifierServiceFactory>().GetEROPSAltsSpecifierService();
        }

        public static void RegisterLegacyScheduledFlightService(string url = null)
        {
            Register<ILegacyScheduledFlightServiceFactory, LegacyScheduledFlightServiceFactory>(url, "LegacyScheduledFlightServiceEndpointAddress", "LegacyScheduledFlight");
        }

        public static ILegacyScheduledFlightService GetLegacyScheduledFlightService()
        {
            return Factory<ILegacyScheduledFlightServiceFactory>().GetLegacyScheduledFlightService();
        }

        public static void RegisterEnrouteTerrainAnalysisService(string url = null)
        {
            Register<IEnrouteTerrainAnalysisServiceFactory, EnrouteTerrainAnalysisServiceFactory>(url, "EnrouteTerrainAnalysisServiceEndpointAddress", "EnrouteTerrainAnalysis");
        }

        public static void RegisterBorderIntersectionService(string url = null)
        {
            Register<IBorderIntersectionServiceFactory, BorderIntersectionServiceFactory>(url, "BorderIntersectionServiceEndpointAddress", "BorderIntersection");
        }

        public static void RegisterAMEXSYService(string url = null)
        {
            Register<IAMEXSYServiceFactory, AMEXSYServiceFactory>(url, "AMEXSYServiceEndpointAddress", "AMEXSY");
        }

        public static IAMEXSYService GetAMEXSYService()
        {
            return Factory<IAMEXSYServiceFactory>().GetAMEXSYService();
        }

        public static void RegisterPPSDocumentUploadService(string url = null)
        {
            Register<IPPSDocumentUploadServiceFactory, PPSDocumentUploadServiceFactory>(url, "PPSDocumentUploadServiceEndpointAddress", "PPS document upload");
        }

        public static IPPSDocumentUploadService GetPPSDocumentUploadService()
        {
            return Factory<IPPSDocumentUploadServiceFactory>().GetPPSDocumentUploadService();
        }

        public static void RegisterCrewBriefingUploadedDocumentsService(string url = null)
        {
            Register<ICrewBriefingUploadedDocumentsServiceFactory, CrewBriefingUploadedDocumentsServiceFactory>(url, "CrewBriefingUploadedDocumentsServiceEndpointAddress", "crew briefing uploaded documents");
        }

        public static ICrewBriefingUploadedDocumentsService GetCrewBriefingUploadedDocumentsService()
        {
            return Factory<ICrewBriefingUploadedDocumentsServiceFactory>().GetCrewBriefingUploadedDocumentsService();
        }

        public static void RegisterWXDataService(string url = null)
        {
            Register<IWXDataServiceFactory, WXDataServiceFactory>(url, "WXDataServiceEndpointAddress", "WX data");
        }

        public static IWXDataService GetWXDataService()
        {
            return Factory<IWXDataServiceFactory>().GetWXDataService();
        }

        public static void RegisterGenerateRouteService(string url = null)
        {
            Register<IGenerateRouteServiceFactory, GenerateRouteServiceFactory>(url, "GenerateRouteServiceEndpointAddress", "GenerateRoute");
        }

        public static GenerateRouteServiceReference.IGenerateRouteService GetGenerateRouteService()
        {
            return Factory<IGenerateRouteServiceFactory>().GetGenerateRouteService();
        }

        public static void RegisterMelDataService(string url = null)
        {
            Register<IMelDataServiceFactory, MelDataServiceFactory>(url, "MelDataServiceEndpointAddress", "MEL data");
        }

        /// <summary>
        /// Returns the generated client contract, not a wrapper. MelDataServiceFactory hands back
        /// the client itself and sets credentials from user only when the name and password are
        /// both non-empty.
        /// </summary>
        public static MelDataServiceReference.IMelDataService GetMelDataDataService(ASInterfaces.UserInterfaces.IUser user)
        {
            return Factory<IMelDataServiceFactory>().GetMelDataDataService(user);
        }

        public static void RegisterFlightPlanValidationService(string url = null)
        {
            Register<IFlightPlanValidationServiceFactory, FlightPlanValidationServiceFactory>(url, "FlightPlanValidationServiceEndpointAddress", "FlightPlanValidation");
        }

        public static IFlightPlanValidationService GetFlightPlanValidationService()
        {
            return Factory<IFlightPlanValidationServiceFactory>().GetFlightPlanValidationService();
        }

        /// <summary>
        /// Registers the runway selection and the runway retrieval factories, both on the runway selection endpoint.
        /// </summary>
        public static void RegisterRunwaySelectionService(string url = null)
        {
            // Each line reads the setting and builds its own specification, so the two factories
            // hold equal but separate specification objects. If this first call throws, neither
            // factory is registered.
            Register<IRunwaySelectionServiceFactory, RunwaySelectionServiceFactory>(url, "RunwaySelectionServiceEndpointAddress", "Runway Selection");
            // Runs second, so a missing URL has already been caught by the line above.
            Register<IRunwayRetrievalServiceFactory, RunwayRetrievalServiceFactory>(url, "RunwaySelectionServiceEndpointAddress", "Runway Selection");
        }

        public static void RegisterRiskAssessmentService(string url = null)
        {
            // Passing the specification through InjectionConstructor selects the one-argument
            // constructor. Here the url argument can therefore override the setting, which the
            // parameterless constructor would always read.
            Register<IRiskAssessmentServiceFactory, RiskAssessmentServiceFactory>(url, "RiskAssessmentServiceEndpointAddress", "RiskAssessment");
        }

        public static void RegisterFlightRegistrationService(string url = null)
        {
            Register<IFlightRegistrationServiceFactory, FlightRegistrationServiceFactory>(url, "FlightRegistrationServiceEndpointAddress", "FlightRegistration");
        }

        public static IFlightRegistrationService GetFlightRegistrationService(ASInterfaces.UserInterfaces.IUser user)
        {
            return Factory<IFlightRegistrationServiceFactory>().GetFlightRegistrationService(user);
        }

        public static void RegisterRetrieveScheduledFlightService(string url = null)
        {
            Register<IRetrieveScheduledFlightServiceFactory, RetrieveScheduledFlightServiceFactory>(url, "RetrieveScheduledFlightServiceEndpointAddress", "RetrieveScheduledFlight");
        }

        public static IRetrieveScheduledFlightService GetRetrieveScheduledFlightService()
        {
            return Factory<IRetrieveScheduledFlightServiceFactory>().GetRetrieveScheduledFlightService();
        }

        public static void RegisterCFMURouteService(string url = null)
        {
            Register<ICFMURouteServiceFactory, CFMURouteServiceFactory>(url, "CFMURouteServiceEndpointAddress", "CFMURoute");
        }

        public static CFMURouteServiceReference.ICFMURouteService GetCFMURouteService()
        {
            return Factory<ICFMURouteServiceFactory>().GetCFMURouteService();
        }

        /// <summary>
        /// A web address of the crew-briefing server with its http path (scheme, host and port) replaced by that of the
        /// crew-briefing uploaded-documents service endpoint the settings name; unchanged when no endpoint is set.
        /// </summary>
        public static string ReplaceHttpPathInUrl(string url)
        {
            // Only the scheme, host and port of this setting are used. Its path is dropped, while
            // the path, query and fragment of url are kept.
            string endpoint = ConfigurationManager.AppSettings["CrewBriefingUploadedDocumentsServiceEndpointAddress"];
            // With no setting, url comes back untouched, even when it is null or not a valid URI.
            if (string.IsNullOrEmpty(endpoint))
                return url;

            // A null url throws ArgumentNullException here once the setting is present.
            var address = new UriBuilder(url);
            // new Uri needs an absolute address, so a relative setting throws UriFormatException.
            var server = new Uri(endpoint);
            address.Scheme = server.Scheme;
            address.Host = server.Host;
            // Uri.Port gives the scheme's default when the setting names no port, for example 443
            // for https.
            address.Port = server.Port;
            // For example, url with scheme http, host A, port 8080 and path /docs/a.pdf, against a
            // setting of https on host B with no port, gives https on host B with path
            // /docs/a.pdf. ToString leaves out the default port 443.
            return address.Uri.ToString();
        }

        public static void RegisterUSRouteService(string url = null)
        {
            Register<IUSRouteServiceFactory, USRouteServiceFactory>(url, "USRouteServiceEndpointAddress", "US route");
        }

        public static IUSRouteService GetUSRouteService(ASInterfaces.UserInterfaces.IUser user)
        {
            return Factory<IUSRouteServiceFactory>().GetUSRouteService(user);
        }

        /// <summary>
        /// Route assistance is the flight-plan validation and route assistance service: its factory on that endpoint.
        /// </summary>
        public static void RegisterRouteAssistanceService(string url = null)
        {
            // Delegates wholesale. With no url, the fallback setting is therefore
            // FlightPlanValidationServiceEndpointAddress, and the error message names
            // FlightPlanValidation.
            RegisterFlightPlanValidationService(url);
        }

        public static void RegisterGoogleEarthFlightService(string url = null)
        {
            Register<IGoogleEarthFlightServiceFactory, GoogleEarthFlightServiceFactory>(url, "GoogleEarthFlightServiceEndpointAddress", "Google Earth flight");
        }

        public static IGoogleEarthFlightService GetGoogleEarthFlightService()
        {
            return Factory<IGoogleEarthFlightServiceFactory>().GetGoogleEarthFlightService();
        }

        /// <summary>
        /// Set only by RegisterRoutesFetcherService and null until then. It holds a plain address,
        /// not a container registration.
        /// </summary>
        private static string s_RoutesFetcherServiceAddress;

        public static void RegisterRoutesFetcherService(string url = null)
        {
            // Borrows CreateSpecification for its URL choice and its missing-URL exception,
            // keeping only the Url; the 60000 ms timeout is dropped.
            s_RoutesFetcherServiceAddress = CreateSpecification(url, "RoutesFetcherServiceEndpointAddress", "RoutesFetcher").Url;
        }

        /// <summary>
        /// The root address of the routes-fetcher REST service (the route service routes of 137).
        /// </summary>
        public static string GetRoutesFetcherServiceAddress()
        {
            // Before registration, reads RoutesFetcherServiceEndpointAddress on every call without
            // storing it, and throws as Register does if the setting is missing.
            return s_RoutesFetcherServiceAddress ?? CreateSpecification(null, "RoutesFetcherServiceEndpointAddress", "RoutesFetcher").Url;
        }

        public static void RegisterScheduledFlightService(string url = null)
        {
            Register<IScheduledFlightServiceFactory, ScheduledFlightServiceFactory>(url, "ScheduledFlightServiceEndpointAddress", "ScheduledFlight");
        }

        public static IScheduledFlightService GetScheduledFlightService()
        {
            // Returns through the ScheduledFlightServiceFactory registered above, which wraps the
            // client in Services.ScheduledFlightService.
            return Factory<IScheduledFlightServiceFactory>().GetScheduledFlightService();
        }
    }
}
