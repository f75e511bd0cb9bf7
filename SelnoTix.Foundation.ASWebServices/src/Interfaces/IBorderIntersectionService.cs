/*
 * Describes a border-intersection request. It holds a flight specification with route, level and
 * SID/STAR calculation options, flags for country borders and for all FIRs, and a list of chosen
 * FIR airspaces. The service takes such a request, and its factory gives out disposable instances.
 * A separate response interface carries intersection points, an error and a success flag.
 */
using System;
using System.Collections.Generic;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    /// <summary>
    /// An area whose borders the route is checked against: its name, its shape as well-known text
    /// and its flight-level band.
    /// </summary>
    public interface IAirspace
    {
        string Name { get; set; }
        string Shape { get; set; }
        int LowerFLLimit { get; set; }
        int UpperFLLimit { get; set; }
    }

    public interface IFlightCalculationSIDSTAROptions
    {
        bool ForceUseOfProceduresIfAvailable { get; set; }
        bool FullSIDSTARCalculation { get; set; }
        bool IgnoreExplicitSIDSTARsInATCString { get; set; }
        int SIDDistance { get; set; }
        int STARDistance { get; set; }
        bool UseLongestSIDSTAR { get; set; }
        bool UseShortestSIDSTAR { get; set; }
        bool UseStaticSIDSTARDistance { get; set; }
    }

    public interface IFlightCalculationOptions
    {
        IFlightCalculationSIDSTAROptions SIDSTAROptions { get; set; }
    }

    /// <summary>
    /// The flight whose route the border-intersection service follows.
    /// </summary>
    public interface IFlightSpecification
    {
        string AircraftTailNumber { get; set; }
        string TypeOfAircraft { get; set; }
        string DepartureAirport { get; set; }
        string DestinationAirport { get; set; }
        string ICAOIdent { get; set; }
        /// <summary>
        /// The level is nullable, so a specification may leave it unset.
        /// </summary>
        int? FlightLevel { get; set; }
        DateTime ScheduledTimeOfDeparture { get; set; }
        string ATCRoute { get; set; }
        IFlightCalculationOptions CalculationOptions { get; set; }
    }

    public interface IBorderIntersectionRequest
    {
        string PPSName { get; set; }
        string PPSUserName { get; set; }
        IFlightSpecification FlightSpecification { get; set; }
        bool CalculateCountryBorderIntersections { get; set; }
        bool CalculateAllFIRIntersections { get; set; }
        IEnumerable<IAirspace> FirsToCalculateIntersections { get; set; }
    }
}

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    using SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference;
    using SelnoTix.Utility.ASErrorHandling;

    /// <summary>
    /// IntersectionPoint and ASError come from the imports of this second namespace block, not from
    /// the first block.
    /// </summary>
    public interface IBorderIntersectionResponse
    {
        IntersectionPoint[] IntersectionPoints { get; set; }
        ASError Error { get; set; }
        bool Success { get; set; }
    }

    public interface IBorderIntersectionService : IDisposable
    {
        /// <summary>
        /// Takes the interface-typed request but returns the generated BorderIntersectionResponse
        /// class, not IBorderIntersectionResponse.
        /// </summary>
        BorderIntersectionResponse CalculateBorderIntersection(IBorderIntersectionRequest request);
    }

    public interface IBorderIntersectionServiceFactory
    {
        IBorderIntersectionService GetBorderIntersectionService();
    }
}
