/*
 * Turns a caller's border-intersection request into the service's own request type and returns the
 * service's response as it is. Nested parts are copied only when present: a missing flight,
 * calculation options or SIDSTAR options become null in the request, and a missing FIR list stays
 * null. The local BorderIntersectionResponse class shares a name with the service's reply, but its
 * properties are plain setters that nothing here fills.
 */
using System.Linq;
using SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    /// <summary>
    /// Sends the caller's request, with its flight and the FIRs asked for, as the service's
    /// request.
    /// </summary>
    public class BorderIntersectionService : WebServiceClientOwner<BorderIntersectionClient>, IBorderIntersectionService
    {
        public BorderIntersectionService(BorderIntersectionClient client) : base(client)
        {
        }

        /// <summary>
        /// The return type is qualified because this namespace also defines a
        /// BorderIntersectionResponse; the unqualified name would mean the local class.
        /// </summary>
        public BorderIntersectionServiceReference.BorderIntersectionResponse CalculateBorderIntersection(IBorderIntersectionRequest request)
        {
            var flight = request.FlightSpecification;
            // Of the flight's calculation options only the SIDSTAR ones are read; through the
            // null-conditional chain, a null flight or null options leave this null instead of
            // throwing.
            var options = flight?.CalculationOptions?.SIDSTAROptions;
            // Each FIR asked for is rebuilt as a FIR whose Name and ICAOCode both get the caller's
            // Name, then typed as Airspace to fit the array; shape and flight-level limits are
            // copied as they are.
            return Client.CalculateBorderIntersection(new BorderIntersectionRequest
            {
                PPSName = request.PPSName,
                PPSUserName = request.PPSUserName,
                CalculateCountryBorderIntersections = request.CalculateCountryBorderIntersections,
                CalculateAllFIRIntersections = request.CalculateAllFIRIntersections,
                FirsToCalculateIntersections = request.FirsToCalculateIntersections?.Select(a => (Airspace)new FIR { Name = a.Name, ICAOCode = a.Name, Shape = a.Shape, LowerFLLimit = a.LowerFLLimit, UpperFLLimit = a.UpperFLLimit }).ToArray(),
                FlightSpecification = flight == null ? null : new FlightSpecification
                {
                    AircraftTailNumber = flight.AircraftTailNumber,
                    TypeOfAircraft = flight.TypeOfAircraft,
                    DepartureAirport = flight.DepartureAirport,
                    DestinationAirport = flight.DestinationAirport,
                    ICAOIdent = flight.ICAOIdent,
                    FlightLevel = flight.FlightLevel,
                    ScheduledTimeOfDeparture = flight.ScheduledTimeOfDeparture,
                    ATCRoute = flight.ATCRoute,
                    SIDSTAROptions = options == null ? null : new FlightCalculationSIDSTAROptions
                    {
                        ForceUseOfProceduresIfAvailable = options.ForceUseOfProceduresIfAvailable,
                        FullSIDSTARCalculation = options.FullSIDSTARCalculation,
                        IgnoreExplicitSIDSTARsInATCString = options.IgnoreExplicitSIDSTARsInATCString,
                        SIDDistance = options.SIDDistance,
                        STARDistance = options.STARDistance,
                        UseLongestSIDSTAR = options.UseLongestSIDSTAR,
                        UseShortestSIDSTAR = options.UseShortestSIDSTAR,
                        UseStaticSIDSTARDistance = options.UseStaticSIDSTARDistance
                    }
                }
            });
        }
    }

    /// <summary>
    /// The service's answer as the border intersection manager hands it on.
    /// </summary>
    public class BorderIntersectionResponse : IBorderIntersectionResponse
    {
        public IntersectionPoint[] IntersectionPoints { get; set; }
        public ASError Error { get; set; }
        public bool Success { get; set; }
    }
}
