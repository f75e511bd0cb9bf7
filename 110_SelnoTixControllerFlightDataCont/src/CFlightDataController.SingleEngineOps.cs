/*
 * Runs the single engine operations calculation for the current flight and keeps the calculator so
 * its log can be read later. CalculateSingleEngineOps returns early when there is no aircraft or
 * route, or when the aircraft does not ask for the report. It resolves an unresolved Y or Z route
 * first, then wraps the calculation in performance logging and started and ended events, and
 * reports any error text as a warning.
 */
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Utility.WelnoRex;
using CErrorController;
using System;

namespace SelnoTix.Controller.FlightDataController
{
    public partial class CFlightDataController
    {
        /// <summary>
        /// Holds the calculator from the latest run; it stays null until CalculateSingleEngineOps
        /// gets past its early returns.
        /// </summary>
        private MSingleEngineOpsCalculator SingleEngineOpsCalculator { get; set; }

        public String GetSingleEngineOpsCalculationLog()
        {
            // Before any calculation the log is an empty string rather than null.
            if (SingleEngineOpsCalculator == null)
                return String.Empty;

            return SingleEngineOpsCalculator.GetCalculationLog();
        }

        private void CalculateSingleEngineOps()
        {
            if (FlightSpec?.Aircraft == null || FlightSpec?.FlightRoute == null)
                return;

            if (!FlightSpec.Aircraft.ShouldPrintSingleEngineOpsReport)
                return;
 
            // A route with flight rules Y or Z and no resolved ATC route is resolved first; routes
            // with other rules go ahead unresolved.
            if (FlightSpec.FlightRoute.ResolvedAtcRoute == null)
            {
                if (FlightSpec.FlightRoute.FlightRules.ShortName.Equals("Y") || FlightSpec.FlightRoute.FlightRules.ShortName.Equals("Z"))
                {
                    this.ResolveRoute(FlightSpec, FlightSpec.FlightRoute, FlightSpec.DepartureTime, FlightSpec.Flightlevel);
                }
            }

            PerformanceReportLogger.Start(FlightSpec.Gufi, PerformanceActionType.SingleEngineOps, "Perform a Single Engine Ops calculation of flight", "");

            RaiseSingleEngineOpsCalculationStarted();

            // A calculator is obtained for the current specification and flight log on each run,
            // replacing the previous one.
            this.SingleEngineOpsCalculator = MSingleEngineOpsCalculator.Instance(this.FlightSpec, this.FlightLog);

            String errorMessage = SingleEngineOpsCalculator.Calculate();

            // Calculation errors are not thrown: a non-blank message is prefixed, logged and shown
            // as a warning, and the ended event still follows.
            if (!String.IsNullOrWhiteSpace(errorMessage))
            {
                errorMessage = "Could not perform Single Engine Ops calculations: " + errorMessage;
                SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(this.GetType()).Warning(errorMessage);
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, errorMessage, FlightSpec.UniqueId);
            }

            RaiseSingleEngineOpsCalculationEnded();

            PerformanceReportLogger.Stop(FlightSpec.Gufi, PerformanceActionType.SingleEngineOps);
        }
        private void RaiseSingleEngineOpsCalculationEnded()
        {
            SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(this.GetType()).Debug("PPS-4350 RaiseSingleEngineOpsCalculationEnded");
            this.SingleEngineOpsCalculationEnded?.Invoke(this, EventArgs.Empty);
        }

        private void RaiseSingleEngineOpsCalculationStarted()
        {
            SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(this.GetType()).Debug("PPS-4350 RaiseSingleEngineOpsCalculationStarted");
            this.SingleEngineOpsCalculationStarted?.Invoke(this, EventArgs.Empty);
        }
    }
}
