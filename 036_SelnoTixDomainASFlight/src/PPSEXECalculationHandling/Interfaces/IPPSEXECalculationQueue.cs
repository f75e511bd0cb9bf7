using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces
{
    /// <summary>
    /// Queue of waiting calculations, highest priority first (implemented by PPSEXECalculationPrioritizedQueue).
    /// </summary>
    public interface IPPSEXECalculationPrioritizedQueue
    {
        IPPSEXECalculation PopCalculation();
        bool PushCalculation(IPPSEXECalculation calculationObject);
        bool AbortCalculation(IPPSEXECalculation request);
        int AbortAllCalculationsCreatedByModule(Guid moduleGuid);
        IReadOnlyCollection<IPPSEXECalculation> PeekAllQueuedCalculations();
    }

    /// <summary>
    /// Runs one calculation, or reuses an identical previous main run (implemented by PPSEXECalculationPerformer).
    /// </summary>
    public interface IPPSEXECalculationPerformer
    {
        IPPSEXECalculation PerformCalculation(IPPSEXECalculation calculation);
        int RemoveAllCalculationsCreatedByModule(Guid moduleGuid);
    }

    /// <summary>
    /// Takes calculations off the queue and hands them to the performer (implemented by PPSEXECalculationConsumer).
    /// </summary>
    public interface IPPSEXECalculationConsumer
    {
        void Start(IPPSEXECalculationPrioritizedQueue prioritizedQueue, IPPSEXECalculationPerformer calculationPerformer);
        void Stop();
    }
}
