/*
 * Declares the entry point for queued PPS calculations: callers request a calculation of a given
 * kind, passing a calculation function and a callback that receives the IPPSEXECalculation.
 * Callers can also remove every calculation that one module created.
 */
using System;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;

namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces
{
    /// <summary>
    /// Entry of the queued PPS calculations (implemented by PPSEXECalculationManager).
    /// </summary>
    public interface IPPSEXECalculationManager
    {
        /// <summary>
        /// Takes no parameters, unlike IPPSEXECalculationConsumer.Start, which is given the queue
        /// and the performer.
        /// </summary>
        void Start();

        /// <summary>
        /// Main, force and dispatch requests take only the concrete EFlightSpecification and no
        /// route, unlike the compare and PDP requests.
        /// </summary>
        bool RequestMainCalculation(EFlightSpecification flightSpecification, Func<IEFlightSpecification, EFlightRoute, EFlightCalculationType, IFlightLog> calculationFunction, Action<IPPSEXECalculation> callbackAction);

        /// <summary>
        /// The route to calculate is passed separately from the flight specification.
        /// </summary>
        bool RequestCompareCalculation(IEFlightSpecification flightSpecification, EFlightRoute flightRoute, Func<IEFlightSpecification, EFlightRoute, EFlightCalculationType, IFlightLog> calculationFunction, Action<IPPSEXECalculation> callbackAction);

        bool RequestForceCalculation(EFlightSpecification flightSpecification, Func<IEFlightSpecification, EFlightRoute, EFlightCalculationType, IFlightLog> calculationFunction, Action<IPPSEXECalculation> callbackAction);

        bool RequestDispatchCalculation(EFlightSpecification flightSpecification, Func<IEFlightSpecification, EFlightRoute, EFlightCalculationType, IFlightLog> calculationFunction, Action<IPPSEXECalculation> callbackAction);

        bool RequestPDPBaselineCalculation(IEFlightSpecification flightSpecification, EFlightRoute flightRoute, Func<IEFlightSpecification, EFlightRoute, EFlightCalculationType, IFlightLog> calculationFunction, Action<IPPSEXECalculation> callbackAction);

        bool RequestPDPPointCandidateCalculation(IEFlightSpecification flightSpecification, EFlightRoute flightRoute, Func<IEFlightSpecification, EFlightRoute, EFlightCalculationType, IFlightLog> calculationFunction, Action<IPPSEXECalculation> callbackAction);

        /// <summary>
        /// Takes a module Guid, the same kind of value each IPPSEXECalculation exposes as
        /// CreatorModuleGuid.
        /// </summary>
        void RemoveAllCalculationsCreatedByModule(Guid uniqueModuleGuid);
    }
}
