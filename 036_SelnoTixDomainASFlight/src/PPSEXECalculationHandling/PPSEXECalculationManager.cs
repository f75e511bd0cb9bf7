/*
 * Turns calculation requests into queued tasks and starts the consumer that works on that queue.
 * Each Request method asks the helper held in PPSEXECalculationDataHelperLocator to build a
 * calculation object for one calculation type. It then pushes that object onto the shared
 * prioritized queue and returns the queue's answer. Start hands the same queue and the performer
 * to the consumer once; later calls do nothing. Removing by module goes to both the queue and the
 * performer. The locator's helper must be assigned before any Request method runs, otherwise the
 * call throws a NullReferenceException.
 */
namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling
{
    using FlightCalculation;
    using FlightLog;
    using FlightSpecification;
    using PPSEXECalculationHandling.Interfaces;
    using System;
    using ASInterfaces.EntityInterfaces;
    using Domain.ASRoute;

    public class PPSEXECalculationManager : IPPSEXECalculationManager
    {
        /// <summary>
        /// Set only after _consumer.Start returns, so a Start that throws leaves it false and a
        /// later Start tries again. Nothing in this class resets it to false.
        /// </summary>
        private bool _isRunning;
        /// <summary>
        /// Every Request method pushes into this one instance, and Start passes the same instance
        /// to the consumer, which links the requests to the consumer.
        /// </summary>
        private readonly IPPSEXECalculationPrioritizedQueue _queue;
        private readonly IPPSEXECalculationConsumer _consumer;
        /// <summary>
        /// Given to the consumer in Start and also called directly when a module's calculations are
        /// removed.
        /// </summary>
        private readonly IPPSEXECalculationPerformer _performer;

        /// <summary>
        /// Stores the collaborators without null checks and starts nothing; the consumer is only
        /// started by Start.
        /// </summary>
        public PPSEXECalculationManager(IPPSEXECalculationPrioritizedQueue queue, IPPSEXECalculationConsumer consumer, IPPSEXECalculationPerformer performer)
        {
            _isRunning = false;
            _queue = queue;
            _consumer = consumer;
            _performer = performer;
        }

        /// <summary>
        /// Starts the manager.
        /// </summary>
        public void Start()
        {
            // This guard makes repeated Start calls harmless: the consumer is started at most once
            // per manager.
            if (_isRunning)
            {
                return;
            }

            _consumer.Start(_queue, _performer);
            _isRunning = true;
        }

        /// <summary>
        /// Requests a Main calculation.
        /// </summary>
        public bool RequestMainCalculation(EFlightSpecification flightSpecification,
                                           Func<IEFlightSpecification, EFlightRoute, EFlightCalculationType, IFlightLog> calculationFunction,
                                           Action<IPPSEXECalculation> callbackAction)
        {
            // The helper builds a new PPSEXECalculation stamped with the specification's Gufi and
            // DateTime.Now. The route is taken from the specification itself, so a Main request
            // always uses that specification's own route.
            IPPSEXECalculation calculationTask =
                PPSEXECalculationDataHelperLocator.PPSEXECalculationDataHelper
                                                  .CreatePPSEXECalculationObject(flightSpecification,
                                                                                 flightSpecification.FlightRoute,
                                                                                 EFlightCalculationType.Main,
                                                                                 calculationFunction,
                                                                                 callbackAction);

            // Nothing is calculated here: calculationFunction and callbackAction are only stored
            // in the task, and the bool is whatever the queue reports for the push.
            return _queue.PushCalculation(calculationTask);

        }

        /// <summary>
        /// Requests a Compare calculation.
        /// </summary>
        public bool RequestCompareCalculation(IEFlightSpecification flightSpecification,
                                                       EFlightRoute flightRoute,
                                                       Func<IEFlightSpecification, EFlightRoute, EFlightCalculationType, IFlightLog> calculationFunction,
                                                       Action<IPPSEXECalculation> callbackAction)
        {
            // Unlike Main, the route is passed in separately. This lets a route other than the
            // specification's own be calculated under RouteCompareSimple.
            IPPSEXECalculation calculationTask =
                PPSEXECalculationDataHelperLocator.PPSEXECalculationDataHelper
                                                  .CreatePPSEXECalculationObject(flightSpecification,
                                                                                 flightRoute,
                                                                                 EFlightCalculationType.RouteCompareSimple,
                                                                                 calculationFunction,
                                                                                 callbackAction);

            // The result of the push is returned unchanged. Neither the function nor the callback
            // is run in this method.
            return _queue.PushCalculation(calculationTask);
        }

        /// <summary>
        /// Requests the force calculation.
        /// </summary>
        /// <param name="flightSpecification">The flight specification.</param>
        /// <param name="calculationFunction">The calculation function.</param>
        /// <param name="callbackAction">The callback action.</param>
        /// <returns></returns>
        public bool RequestForceCalculation(EFlightSpecification flightSpecification,
                                             Func<IEFlightSpecification, EFlightRoute, EFlightCalculationType, IFlightLog> calculationFunction,
                                             Action<IPPSEXECalculation> callbackAction)
        {
            // Built the same way as Main, with the specification's own route. Only the
            // ForceCalculation type differs, so any different handling is left to the code that
            // later reads the task.
            IPPSEXECalculation calculationTask =
                PPSEXECalculationDataHelperLocator.PPSEXECalculationDataHelper
                                                  .CreatePPSEXECalculationObject(flightSpecification,
                                                                                 flightSpecification.FlightRoute,
                                                                                 EFlightCalculationType.ForceCalculation,
                                                                                 calculationFunction,
                                                                                 callbackAction);

            // The queue's push result is returned unchanged.
            return _queue.PushCalculation(calculationTask);
        }


        /// <summary>
        /// Requests the dispatch calculation.
        /// </summary>
        /// <param name="flightSpecification">The flight specification.</param>
        /// <param name="calculationFunction">The calculation function.</param>
        /// <param name="callbackAction">The callback action.</param>
        /// <returns></returns>
        public bool RequestDispatchCalculation(EFlightSpecification flightSpecification,
                                                Func<IEFlightSpecification, EFlightRoute, EFlightCalculationType, IFlightLog> calculationFunction,
                                                Action<IPPSEXECalculation> callbackAction)
        {
            // Built the same way as Main, with the specification's own route, but tagged
            // DispatchCalculation.
            IPPSEXECalculation calculationTask =
                PPSEXECalculationDataHelperLocator.PPSEXECalculationDataHelper
                                                  .CreatePPSEXECalculationObject(flightSpecification,
                                                                                 flightSpecification.FlightRoute,
                                                                                 EFlightCalculationType.DispatchCalculation,
                                                                                 calculationFunction,
                                                                                 callbackAction);

            // The queue's push result is returned unchanged; the callback runs later, when the
            // task is processed, if at all.
            return _queue.PushCalculation(calculationTask);
        }

        /// <summary>
        /// Requests a PDP Baseline calculation.
        /// </summary>
        public bool RequestPDPBaselineCalculation(IEFlightSpecification flightSpecification, EFlightRoute flightRoute,
                                                  Func<IEFlightSpecification, EFlightRoute, EFlightCalculationType, IFlightLog> calculationFunction,
                                                  Action<IPPSEXECalculation> callbackAction)
        {
            // Like Compare, this takes an explicit route with an IEFlightSpecification, so the
            // baseline can be calculated on a route the caller chooses.
            IPPSEXECalculation calculationTask =
                PPSEXECalculationDataHelperLocator.PPSEXECalculationDataHelper
                                                  .CreatePPSEXECalculationObject(flightSpecification,
                                                                                 flightRoute,
                                                                                 EFlightCalculationType.PDPBaselineCalculation,
                                                                                 calculationFunction,
                                                                                 callbackAction);

            // The queue's push result is returned unchanged.
            return _queue.PushCalculation(calculationTask);
        }

        /// <summary>
        /// Requests a PDP Point Candidate calculation.
        /// </summary>
        public bool RequestPDPPointCandidateCalculation(IEFlightSpecification flightSpecification, EFlightRoute flightRoute,
                                    Func<IEFlightSpecification, EFlightRoute, EFlightCalculationType, IFlightLog> calculationFunction,
                                    Action<IPPSEXECalculation> callbackAction)
        {
            // Same shape as the baseline request; only the PDPPointCandidateCalculation type
            // differs.
            IPPSEXECalculation calculationTask =
                PPSEXECalculationDataHelperLocator.PPSEXECalculationDataHelper
                                                  .CreatePPSEXECalculationObject(flightSpecification,
                                                                                 flightRoute,
                                                                                 EFlightCalculationType.PDPPointCandidateCalculation,
                                                                                 calculationFunction,
                                                                                 callbackAction);

            // The queue's push result is returned unchanged.
            return _queue.PushCalculation(calculationTask);
        }

        /// <summary>
        /// Removes all calculations created by a module.
        /// </summary>
        public void RemoveAllCalculationsCreatedByModule(Guid uniqueModuleGuid)
        {
            // If module is deallocated, PPSEXECalculation tasks initiated by this module
            // must be aborted. Also, any result from that task must be discarded.
            _queue.AbortAllCalculationsCreatedByModule(uniqueModuleGuid);
            // The queue and the performer are asked separately, so calculations held in either
            // place are covered. Calling only one of them would leave the module's entries in the
            // other.
            _performer.RemoveAllCalculationsCreatedByModule(uniqueModuleGuid);
        }
    }
}
