/*
 * Runs a background loop that takes calculations from a prioritized queue one at a time, passes
 * each to a performer, then invokes the callback carried by the returned calculation. Start stores
 * both collaborators and launches the loop; Stop cancels it, and the loop ends after its current
 * iteration.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling
{
    public class PPSEXECalculationConsumer : IPPSEXECalculationConsumer
    {
        /// <summary>
        /// Static, so it is shared by every consumer instance: Stop on any one signals all running
        /// loops.
        /// </summary>
        private static readonly CancellationTokenSource cancellationTokenSource = new CancellationTokenSource();

        private IPPSEXECalculationPrioritizedQueue _prioritizedQueue;
        private IPPSEXECalculationPerformer _calculationPerformer;

        public void Start(IPPSEXECalculationPrioritizedQueue prioritizedQueue,
            IPPSEXECalculationPerformer calculationPerformer)
        {
            _prioritizedQueue = prioritizedQueue;
            _calculationPerformer = calculationPerformer;

            Task.Run(PerformCalculations, cancellationTokenSource.Token);
        }
        public void Stop()
        {
            cancellationTokenSource.Cancel();
        }

        /// <summary>
        /// perform calculations
        /// </summary>
        private async Task PerformCalculations()
        {
            var logger = ASLogManager.Instance.GetLogger(GetType());
            while (!cancellationTokenSource.Token.IsCancellationRequested)
            {
                try
                {
                    // The pop runs on a thread-pool task and is awaited without the token, so
                    // cancellation is seen only after a calculation comes back.
                    var calculation = await Task.Run(() => { return _prioritizedQueue.PopCalculation(); });


                    ASLogManager.Instance.GetLogger(GetType())
                        .Debug($"PPS-4393 PoppedCalculation for {calculation.Input.CalculationType}");

                    calculation = _calculationPerformer.PerformCalculation(calculation);
                    ASLogManager.Instance.GetLogger(GetType())
                        .Debug($"PPS-4393 PerformedCalculation {calculation.Input.CalculationType}");

                    // The callback receives the object returned by the performer, which need not
                    // be the one popped.
                    calculation.CallbackAction(calculation);
                    ASLogManager.Instance.GetLogger(GetType())
                        .Debug($"PPS-4393 Invoked CallbackAction {calculation.Input.CalculationType}");
                }

                catch (ObjectDisposedException)
                {
                }
                catch (Exception ex)
                {
                    // Any other failure is logged and the loop moves on to the next calculation,
                    // skipping the remaining steps for this one.
                    logger.CriticalError(ex.Message, ex);
                }
            }
        }
    }
}
