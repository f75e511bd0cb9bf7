/*
 * Bundles one flight calculation request with what is needed to run and report it: the creator
 * module, the creation time, an input built from specification, route and calculation type, an
 * empty output, the function that computes a flight log, and the callback that receives the
 * finished object. Timing, sanitized FLT text and hash, decision and exception can be set after
 * construction.
 */
using System;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;

namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling
{
    internal class PPSEXECalculation : IPPSEXECalculation
    {
        public PPSEXECalculation(Guid moduleGuid, DateTime now, IEFlightSpecification flightSpec, EFlightRoute route,
            EFlightCalculationType calculationType,
            Func<IEFlightSpecification, EFlightRoute, EFlightCalculationType, IFlightLog> calculationFunction, Action<IPPSEXECalculation> callbackAction)
        {
            // A new Guid for each instance, so two requests with identical input still differ by
            // identity.
            UniqueGuid = Guid.NewGuid();
            CreatorModuleGuid = moduleGuid;
            CreationTime = now;
            CallbackAction = callbackAction;
            CalculationFunction = calculationFunction;
            Input = new PPSEXECalculationInput(flightSpec, route, calculationType);
            Output = new PPSEXECalculationOutput();
        }

        public Guid UniqueGuid { get; }
        public Func<IEFlightSpecification, EFlightRoute, EFlightCalculationType, IFlightLog> CalculationFunction { get; }
        public Action<IPPSEXECalculation> CallbackAction { get; }
        public IPPSEXECalculationInput Input { get; }
        public IPPSEXECalculationOutput Output { get; }
        public DateTime CreationTime { get; }
        /// <summary>
        /// Both times stay DateTime.MinValue until assigned; only CreationTime is fixed by the
        /// constructor.
        /// </summary>
        public DateTime BeginTime { get; set; }
        public DateTime CompleteTime { get; set; }
        public string SanitizedFLTFileText { get; set; }
        public int SanitizedFLTHashCode { get; set; }
        public Guid CreatorModuleGuid { get; }
        public EPPSEXECalculationDecision CalculationDecision { get; set; }
        public Exception Exception { get; set; }
    }
}
