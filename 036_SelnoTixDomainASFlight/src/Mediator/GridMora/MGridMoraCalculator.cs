/*
 * Runs a grid MORA check for a flight. Four sub-calculators cover the destination route, the two
 * alternate routes and the take-off alternate route, and they run in parallel. Their results are
 * written back onto the flight specification and its routes as remarks, route messages, a
 * below-MORA flag and a combined warning. Calculate drives one run.
 * ShouldPerformGridMoraCalculation lets a caller skip a rerun by comparing current compare strings
 * with those stored at the end of the last completed run.
 */
using System;
using System.Threading.Tasks;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASFlight.Entity.GridMora;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Ressources;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASFlight.Mediator.GridMora
{
    public class MGridMoraCalculator
    {
        /// <summary>
        /// Source tag for route messages. It is used both to add and to remove this calculator's
        /// messages, so a rerun replaces earlier messages instead of piling up new ones.
        /// </summary>
        private const string RouteMessageSource = "GridMoraCalc";
        /// <summary>
        /// Prefix put on route remarks and on the combined warning, but not on route messages.
        /// </summary>
        private const string WarningHeader = "Warning: ";

        /// <summary>
        /// Both arguments are cast with as, so any other implementation leaves the property null.
        /// SetGridMoraForFlight and ShouldPerformGridMoraCalculation then do nothing. The four
        /// sub-calculators share the same log, specification and data provider.
        /// </summary>
        public MGridMoraCalculator(IEFlightSpecification flightSpec, IFlightLog flightLog,
            IMGridMoraDataProvider gridMoraDataProvider)
        {
            this.FlightSpec = flightSpec as EFlightSpecification; //explicit cast for now, should be ok
            this.FlightLog = flightLog as EFlightLog;
            
            // With no flight log, the sub-calculators stay null. This is harmless because
            // FlightLog is then null too, so SetGridMoraForFlight returns before using them.
            if (flightLog != null)
            {
                this.DestinationGridMoraCalculator = new MDestinationGridMoraCalculator(this.FlightLog, this.FlightSpec,
                    gridMoraDataProvider);
                this.Alternate1GridMoraCalculator = new MAlternate1GridMoraCalculator(this.FlightLog, this.FlightSpec,
                    gridMoraDataProvider);
                this.Alternate2GridMoraCalculator = new MAlternate2GridMoraCalculator(this.FlightLog, this.FlightSpec,
                    gridMoraDataProvider);
                this.TakeOffAlternateGridMoraCalculator = new MTakeOffAlternateGridMoraCalculator(this.FlightLog, this.FlightSpec,
                    gridMoraDataProvider);
            }
        }

        protected EFlightLog FlightLog { get; }
        protected EFlightSpecification FlightSpec { get; }

        public MDestinationGridMoraCalculator DestinationGridMoraCalculator { get; }
        public MAlternate1GridMoraCalculator Alternate1GridMoraCalculator { get; }
        public MAlternate2GridMoraCalculator Alternate2GridMoraCalculator { get; }
        public MTakeOffAlternateGridMoraCalculator TakeOffAlternateGridMoraCalculator { get; }

        /// <summary>
        /// Results are written onto FlightSpec and its routes, and nothing is returned.
        /// </summary>
        public void Calculate()
        {
            SetGridMoraForFlight();
        }

        private void SetGridMoraForFlight()
        {
            // Without both a specification and a log, nothing is calculated and earlier remarks
            // and flags are left as they were.
            if (this.FlightSpec == null || this.FlightLog == null)
                return;
            
            // The compare strings are taken before the tasks start, so the stored values match the
            // inputs as they were at the beginning of this run.
            var flightSpecCompareHashCode = this.FlightSpec.GenerateGridMoraCompareString();
            var flightLogCompareHashCode = this.FlightLog.GenerateGridMoraCompareString();
            
            // Each task is created unstarted and writes only to its own captured local, so the
            // four results need no locking. They are read only after WaitAll.
            var taskList = new List<Task>();
            GridMoraCalculationResult destinationGridMoraResult = null;
            var destinationTask = new Task(() =>
            {
                destinationGridMoraResult = this.DestinationGridMoraCalculator.GetGridMoraResult();
            });
            taskList.Add(destinationTask);

            GridMoraCalculationResult alternate1GridMoraResult = null;
            var alternate1Task = new Task(() =>
            {
                alternate1GridMoraResult = this.Alternate1GridMoraCalculator.GetGridMoraResult();
            });
            taskList.Add(alternate1Task);

            GridMoraCalculationResult alternate2GridMoraResult = null;
            var alternate2Task = new Task(() =>
            {
                alternate2GridMoraResult = this.Alternate2GridMoraCalculator.GetGridMoraResult();
            });
            taskList.Add(alternate2Task);

            GridMoraCalculationResult takeOffAlternateGridMoraResult = null;
            var takeOffAlternateTask = new Task(() =>
            {
                takeOffAlternateGridMoraResult = this.TakeOffAlternateGridMoraCalculator.GetGridMoraResult();
            });
            taskList.Add(takeOffAlternateTask);

            taskList.ForEach(t =>
            {
                t.Start();
            });
            
            // WaitAll blocks until all four tasks finish. If any task throws, WaitAll throws an
            // AggregateException and nothing below is set, so ShouldPerformGridMoraCalculation
            // keeps reporting that a run is needed.
            Task.WaitAll(taskList.ToArray());
            
            // Stored only after every task succeeded, as the baseline for
            // ShouldPerformGridMoraCalculation.
            this.FlightSpecCompareHashCode = flightSpecCompareHashCode;
            this.FlightLogCompareHashCode = flightLogCompareHashCode;
            
            // Each setter touches only its own route and skips a null route.
            this.SetDestinationGridMoraResult(destinationGridMoraResult);
            this.SetAlternate1GridMoraResult(alternate1GridMoraResult);
            this.SetAlternate2GridMoraResult(alternate2GridMoraResult);
            this.SetTakeOffAlternateGridMoraResult(takeOffAlternateGridMoraResult);

            // The flag must be set before the warning because the warning text is built only when
            // the flag is true.
            this.FlightSpec.IsFlightBelowGridMora = GetIsFlightBelowGridMora(
                destinationGridMoraResult,
                alternate1GridMoraResult,
                alternate2GridMoraResult,
                takeOffAlternateGridMoraResult
            );
            
            // Reset first, so a flight that no longer violates loses the previous warning text.
            this.FlightSpec.GridMoraWarning = string.Empty;
            if (this.FlightSpec.IsFlightBelowGridMora)
            {
                this.FlightSpec.GridMoraWarning
                    = WarningHeader
                    + Strings.FlightBelowGridMora
                    + System.Environment.NewLine
                    + GetCombinedGridMoraWarning(destinationGridMoraResult, alternate1GridMoraResult,
                        alternate2GridMoraResult, takeOffAlternateGridMoraResult);
            }
        }

        /// <summary>
        /// Returns true as soon as one route that exists has a violating result. A null result, or
        /// a result for a null route, counts as no violation.
        /// </summary>
        private bool GetIsFlightBelowGridMora(GridMoraCalculationResult destinationGridMoraResult, 
            GridMoraCalculationResult alternate1GridMoraResult, GridMoraCalculationResult alternate2GridMoraResult, GridMoraCalculationResult takeOffAlternateGridMoraResult)
        {
            if (this.FlightSpec.FlightRoute != null && destinationGridMoraResult != null && destinationGridMoraResult.IsViolatingGridMora)
                return true;
            
            if (this.FlightSpec.ALT1Route != null && alternate1GridMoraResult != null && alternate1GridMoraResult.IsViolatingGridMora)
                return true;
            
            if (this.FlightSpec.ALT2Route != null && alternate2GridMoraResult != null && alternate2GridMoraResult.IsViolatingGridMora)
                return true;
            
            if (this.FlightSpec.DALTRoute != null && takeOffAlternateGridMoraResult != null && takeOffAlternateGridMoraResult.IsViolatingGridMora)
                return true;
            
            return false;
        }

        /// <summary>
        /// Joins the warnings of the violating routes in a fixed order, separated by newlines. For
        /// example, with the destination and alternate 2 violating, the text is "Destination
        /// route:", newline, the destination warning, newline, then "Route to alternate2: "
        /// followed by its warning on the same line.
        /// </summary>
        private string GetCombinedGridMoraWarning(GridMoraCalculationResult destinationGridMoraResult,
            GridMoraCalculationResult alternate1GridMoraResult,
            GridMoraCalculationResult alternate2GridMoraResult, 
            GridMoraCalculationResult takeOffAlternateGridMoraResult)
        {
            var combinedWarning = string.Empty;
            
            // Assigned rather than appended because this is always the first part.
            if (this.FlightSpec.FlightRoute != null && destinationGridMoraResult != null && destinationGridMoraResult.IsViolatingGridMora)
                combinedWarning = "Destination route: " + Environment.NewLine + destinationGridMoraResult.GridMoraWarning;
            
            if (this.FlightSpec.ALT1Route != null && alternate1GridMoraResult != null && alternate1GridMoraResult.IsViolatingGridMora)
            {
                if (!string.IsNullOrEmpty(combinedWarning))
                    combinedWarning += Environment.NewLine;
                
                combinedWarning += "Route to alternate1: " + Environment.NewLine + alternate1GridMoraResult.GridMoraWarning;
            }
            
            if (this.FlightSpec.ALT2Route != null && alternate2GridMoraResult != null && alternate2GridMoraResult.IsViolatingGridMora)
            {
                if (!string.IsNullOrEmpty(combinedWarning))
                    combinedWarning += Environment.NewLine;
                
                combinedWarning += "Route to alternate2: " + alternate2GridMoraResult.GridMoraWarning;
            }
            
            if (this.FlightSpec.DALTRoute != null && takeOffAlternateGridMoraResult != null && takeOffAlternateGridMoraResult.IsViolatingGridMora)
            {
                if (!string.IsNullOrEmpty(combinedWarning))
                    combinedWarning += Environment.NewLine;
                
                combinedWarning += "Route to takeoff alternate: " + takeOffAlternateGridMoraResult.GridMoraWarning;
            }
            
            return combinedWarning;
        }

        /// <summary>
        /// Clears this route's remarks and this calculator's messages before re-adding them, so
        /// each run leaves at most one message from this source. The remark carries WarningHeader,
        /// and the route message gets the same text without it, marked as an error.
        /// </summary>
        private void SetDestinationGridMoraResult(GridMoraCalculationResult destinationGridMoraResult)
        {
            if (this.FlightSpec.FlightRoute != null)
            {
                this.FlightSpec.FlightRoute.GridMoraRemarks = string.Empty;
                this.FlightSpec.FlightRoute.RouteMessageRemove(RouteMessageSource);
                if (destinationGridMoraResult != null && destinationGridMoraResult.IsViolatingGridMora)
                {
                    var message = Strings.FlightBelowGridMora + Environment.NewLine + destinationGridMoraResult.GridMoraWarning;
                    this.FlightSpec.FlightRoute.GridMoraRemarks = WarningHeader + message;
                    this.FlightSpec.FlightRoute.RouteMessageAdd(message, RouteMessageType.ERROR, RouteMessageSource);
                }
            }
        }

        /// <summary>
        /// Same pattern as the destination setter, applied to ALT1Route.
        /// </summary>
        private void SetAlternate1GridMoraResult(GridMoraCalculationResult alternate1GridMoraResult)
        {
            if (this.FlightSpec.ALT1Route != null)
            {
                this.FlightSpec.ALT1Route.GridMoraRemarks = string.Empty;
                this.FlightSpec.ALT1Route.RouteMessageRemove(RouteMessageSource);
                if (alternate1GridMoraResult != null && alternate1GridMoraResult.IsViolatingGridMora)
                {
                    var message = Strings.FlightBelowGridMora + Environment.NewLine + alternate1GridMoraResult.GridMoraWarning;
                    this.FlightSpec.ALT1Route.GridMoraRemarks = WarningHeader + message;
                    this.FlightSpec.ALT1Route.RouteMessageAdd(message, RouteMessageType.ERROR, RouteMessageSource);
                }
            }
        }

        /// <summary>
        /// Same pattern as the destination setter, applied to ALT2Route.
        /// </summary>
        private void SetAlternate2GridMoraResult(GridMoraCalculationResult alternate2GridMoraResult)
        {
            if (this.FlightSpec.ALT2Route != null)
            {
                this.FlightSpec.ALT2Route.GridMoraRemarks = string.Empty;
                this.FlightSpec.ALT2Route.RouteMessageRemove(RouteMessageSource);
                if (alternate2GridMoraResult != null && alternate2GridMoraResult.IsViolatingGridMora)
                {
                    string message = Strings.FlightBelowGridMora + Environment.NewLine + alternate2GridMoraResult.GridMoraWarning;
                    this.FlightSpec.ALT2Route.GridMoraRemarks = WarningHeader + message;
                    this.FlightSpec.ALT2Route.RouteMessageAdd(message, RouteMessageType.ERROR, RouteMessageSource);
                }
            }
        }
        
        /// <summary>
        /// Same pattern as the destination setter, applied to DALTRoute.
        /// </summary>
        private void SetTakeOffAlternateGridMoraResult(GridMoraCalculationResult takeOffAlternateGridMoraResult)
        {
            if (this.FlightSpec.DALTRoute != null)
            {
                this.FlightSpec.DALTRoute.GridMoraRemarks = string.Empty;
                this.FlightSpec.DALTRoute.RouteMessageRemove(RouteMessageSource);
                if (takeOffAlternateGridMoraResult != null && takeOffAlternateGridMoraResult.IsViolatingGridMora)
                {
                    var message = Strings.FlightBelowGridMora + Environment.NewLine + takeOffAlternateGridMoraResult.GridMoraWarning;
                    this.FlightSpec.DALTRoute.GridMoraRemarks = WarningHeader + message;
                    this.FlightSpec.DALTRoute.RouteMessageAdd(message, RouteMessageType.ERROR, RouteMessageSource);
                }
            }
        }

        /// <summary>
        /// Compare strings from the last completed run. They stay null until a run finishes.
        /// </summary>
        private string FlightSpecCompareHashCode { get; set; }
        private string FlightLogCompareHashCode { get; set; }
        
        /// <summary>
        /// Returns false when this instance or either argument lacks a specification or log, or
        /// when this instance's specification has no aircraft or main route.
        /// </summary>
        public bool ShouldPerformGridMoraCalculation(EFlightSpecification flightSpec, EFlightLog flightLog)
        {
            if (this.FlightSpec == null || this.FlightLog == null)
                return false;
            
            if (flightSpec == null || flightLog == null)
                return false;
            
            if (this.FlightSpec.Aircraft == null || this.FlightSpec.FlightRoute == null)
                return false;
            
            // Skips only when both strings equal the stored ones. A change in either the
            // specification or the log asks for a rerun.
            if (this.FlightSpecCompareHashCode == flightSpec.GenerateGridMoraCompareString() &&
                this.FlightLogCompareHashCode == flightLog.GenerateGridMoraCompareString())
            {
                return false;
            }
            
            return true;
        }
    }
}
