/*
 * Holds pending flight calculations in a list and hands them to a consumer in a fixed order of
 * calculation types. PushCalculation adds an item under _lockObject and sets an AutoResetEvent.
 * PopCalculation blocks on that event while the list is empty, then picks one item under the same
 * lock. Dispatch and force calculations go first, oldest first, and cancel the queued Main
 * calculations of the same creator module. Otherwise the newest Main wins and cancels older Main
 * items from its module; then baseline, point-candidate and simple route-compare calculations
 * follow, oldest first.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Threading;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling
{
    /// <summary>
    /// Main class responsible for PPS EXE Calculation prioritization and management 
    /// </summary>
    public class PPSEXECalculationPrioritizedQueue : IPPSEXECalculationPrioritizedQueue
    {
        /// <summary>
        /// Kept unordered; priority is decided at pop time by filtering on type and sorting on
        /// CreationTime, so the order of insertion plays no part.
        /// </summary>
        private List<IPPSEXECalculation> _queue;

        private readonly object _lockObject = new object();

        /// <summary>
        /// Starts unset; each push sets it, and because it auto-resets, one Set releases one
        /// waiting thread and then clears.
        /// </summary>
        private AutoResetEvent _signal = new AutoResetEvent(false);

        public PPSEXECalculationPrioritizedQueue()
        {
            _queue = new List<IPPSEXECalculation>();
        }

        /// <summary>
        /// Returns null when the list holds items but none of them has one of the five handled
        /// types, because every branch then falls through.
        /// </summary>
        public IPPSEXECalculation PopCalculation()
        {
            // The emptiness check takes the lock but the wait happens outside it; the wait helper
            // checks again after clearing the event, so a push between them is not missed.
            if (IsQueueEmpty())
            {
                ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4310 Queue empty, Waiting!");
                WaitForSignal();
                ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4310 Queue no longer Waiting!");
            }

            lock (_lockObject)
            {
                //First check if any forced calculations exists. If so return that one instead of picking in priority order 
                var result = _queue.Where(x=>x.Input.CalculationType == EFlightCalculationType.DispatchCalculation || x.Input.CalculationType == EFlightCalculationType.ForceCalculation).OrderBy(x=>x.CreationTime).FirstOrDefault();
                if (result != null)
                {
                    //Check weather any main calculations initiated by the same module exist and abort these.
                    foreach (var calculation in _queue.Where(x=>x.Input.CalculationType == EFlightCalculationType.Main).Where(x=>x.CreatorModuleGuid == result.CreatorModuleGuid).ToArray())
                    {
                        AbortCalculation(calculation);
                    }
                    _queue.Remove(result);
                    ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4310 DeQueued FORCE CALL {result.Input.CalculationType}. Main-count remaining:{_queue.Count(x => x.Input.CalculationType == EFlightCalculationType.Main)}");

                    return result;
                }
                else
                {
                    //Sort by priority and find Main calculations 
                    result = _queue.Where(x=>x.Input.CalculationType == EFlightCalculationType.Main).OrderByDescending(x=>x.CreationTime).FirstOrDefault();
                    if (result != null)
                    {
                        //Check weather any previous running calculations initiated by the same module exist and abort these.
                        foreach (var calculation in _queue.Where(x=>x.Input.CalculationType == EFlightCalculationType.Main).Where(x=>x.CreatorModuleGuid == result.CreatorModuleGuid).Where(x=>x.CreationTime < result.CreationTime).ToArray())
                        {
                            AbortCalculation(calculation);
                        }
                        _queue.Remove(result);
                        ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4310 DeQueued {result.Input.CalculationType}. Main-count remaining:{_queue.Count(x => x.Input.CalculationType == EFlightCalculationType.Main)}");
                        return result;
                    }
                    else
                    {
                        // Baseline, point-candidate and route-compare tiers abort nothing and
                        // serve oldest first, each tier only when every tier above it found
                        // nothing.
                        result = _queue.Where(x => x.Input.CalculationType == EFlightCalculationType.PDPBaselineCalculation).OrderBy(x => x.CreationTime).FirstOrDefault();
                        if(result != null)
                        {
                            _queue.Remove(result);
                            ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4310 DeQueued {result.Input.CalculationType}. Queue count remaining:{_queue.Count}");
                            return result;
                        }
                        else
                        {
                            result = _queue.Where(x => x.Input.CalculationType == EFlightCalculationType.PDPPointCandidateCalculation).OrderBy(x => x.CreationTime).FirstOrDefault();
                            if (result != null)
                            {
                                _queue.Remove(result);
                                ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4310 DeQueued {result.Input.CalculationType}. Queue count remaining:{_queue.Count}");
                                return result;
                            }
                            else
                            {
                                result = _queue.Where(x => x.Input.CalculationType == EFlightCalculationType.RouteCompareSimple).OrderBy(x => x.CreationTime).FirstOrDefault();
                                if (result != null)
                                {
                                    _queue.Remove(result);
                                    ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4310 DeQueued {result.Input.CalculationType}. Queue count remaining:{_queue.Count}");
                                    return result;
                                }
                            }
                        }
                    }                
                }
            }
            return null;
        }
        
        private void WaitForSignal()
        {
            // Clears any earlier Set so the wait blocks until the next push signals it, unless an
            // item arrived before the clear.
            _signal.Reset();
            if (IsQueueEmpty())
            {
                // Waits with no timeout, so the consumer thread stays blocked until some push sets
                // the event.
                _signal.WaitOne();
            }
        }

        private bool IsQueueEmpty()
        {
            lock (_lockObject)
            {
                return !_queue.Any();
            }
        }

        private void SignalNext()
        {
            _signal.Set();
        }
        /// <summary>
        /// Push a new calculation object into prioritized queue 
        /// </summary>
        /// <param name="calculationObject"></param>
        /// <returns></returns>
        public bool PushCalculation(IPPSEXECalculation calculationObject)
        {
            lock (_lockObject)
            {
                _queue.Add(calculationObject);
                ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4310 Queued calculation:{calculationObject.Input.CalculationType}");
                //Signal handle that data has become available.
                SignalNext();
                // Always returns true; the add cannot be refused.
                return true;
            }            
        }

        /// <summary>
        /// Marks the item Aborted and runs its callback before removing it, so callbacks invoked
        /// from PopCalculation or the bulk abort run while _lockObject is held.
        /// </summary>
        public bool AbortCalculation(IPPSEXECalculation request)
        {
            ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4310 Aborting calculation:{request.Input.CalculationType}");
            request.CalculationDecision = EPPSEXECalculationDecision.Aborted;
            request?.CallbackAction?.Invoke(request);
            // False when the item was not in the list, although it has still been marked and its
            // callback already run.
            return _queue.Remove(request);
        }

        /// <summary>
        /// Counts only items actually removed, e.g. three queued items from the module give 3.
        /// </summary>
        public int AbortAllCalculationsCreatedByModule(Guid moduleGuid)
        {
            var result = 0;
            lock (_lockObject)
            {
                // Snapshot taken first because each abort removes from _queue during the loop.
                IPPSEXECalculation[] targetCalculations = _queue.Where(x=>x.CreatorModuleGuid == moduleGuid).ToArray();

                for (int i = 0; i < targetCalculations.Length; i++)
                {
                    var calculation = targetCalculations[i];
                    if (AbortCalculation(calculation))
                    {
                        result++;
                    }
                }
            }

            return result;
        }


        public IReadOnlyCollection<IPPSEXECalculation> PeekAllQueuedCalculations()
        {
            lock (_lockObject)
            {
                // Copies the list under the lock, so callers can enumerate the result while the
                // queue changes; the elements are the same calculation objects.
                return _queue.ToArray();
            }
        }
    }
}
