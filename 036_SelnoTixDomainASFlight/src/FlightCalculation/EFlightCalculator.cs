/*
 * Runs flight-planning calculations through a single calculation adapter supplied by each
 * subclass. It turns the adapter's flight logs into route fuel, time, distance and cost figures
 * for route comparison, and into a finished main log for full calculations. The adapter is
 * created, used and closed only while a named mutex is held; callers wait up to 30 seconds for it,
 * so the route-compare tasks started by CompareRoutes take turns on the adapter.
 * CalculateFlightLog calculates, applies offload handling, writes costs onto the route, restores
 * ballast tanks, then rewrites main-log codes through the main-log helper and sends telemetry.
 * Close must come last, because it disposes the mutex and clears the field.
 */
#region

using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using SelnoTix.Business.Configuration;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight.Entity.FlightLicense_Validation;
using SelnoTix.Domain.ASFlight.Entity.FlightOptFlightlevel;
using SelnoTix.Domain.ASFlight.Entity.LoadOffload;
using SelnoTix.Domain.ASFlight.Exceptions;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightSpecificationErrorHandling;
using SelnoTix.Domain.ASFlight.MainLogDataHelper;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces;
using SelnoTix.Domain.ASInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Route_entities;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Currency;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Time;
using ASInterfaces.UserInterfaces;
using RouteCalculation;
using TelemetryController;

#endregion

namespace SelnoTix.Domain.ASFlight.FlightCalculation
{
    /// <summary>
    /// Also acts as an observer: Update accepts every event without acting on it, and
    /// OnExceptionoccurred logs reported exceptions as warnings.
    /// </summary>
    public abstract class EFlightCalculator : EAbstractFlightCalculator, IObserver
    {
        #region Fields

        /// <summary>
        /// Milliseconds each WaitOne on the adapter mutex waits. On a timeout, Close returns
        /// silently, CalculateRouteCompareData logs and returns false, and CalculateFlightLog
        /// throws.
        /// </summary>
        private readonly int c_Timeout = 30000;
        /// <summary>
        /// The single adapter created in the constructor. Read and used only while the mutex is
        /// held, and closed by Close.
        /// </summary>
        private IFlightCalculatorAdapter m_Adapter;
        /// <summary>
        /// Guards the adapter. A Mutex belongs to the thread that acquired it and is re-entrant for
        /// that thread, so every WaitOne here is released by the same method in a finally block.
        /// Close sets this field to null.
        /// </summary>
        private Mutex m_AdapterMutex;
        private readonly object m_RouteCompareAdapterLock = new object();
        private readonly ASLog m_Logger;

        #endregion

        #region Constructor

        /// <summary>
        /// Creates the adapter while this thread owns the mutex, which is constructed already
        /// owned. Mutex names are system-wide, so calculators built for the same specification
        /// UniqueId share one mutex, while different specifications get different ones.
        /// </summary>
        protected EFlightCalculator(EFlightSpecification flightSpec)
        {
            m_Logger = ASLogManager.Instance.GetLogger(GetType());
            m_AdapterMutex = new Mutex(true, $"EFlightCalculator::Adapter::{flightSpec.UniqueId}");
            try
            {
                // createAdapter runs inside the base constructor, before any derived constructor
                // body, so implementations can't rely on fields that a derived constructor sets.
                m_Adapter = createAdapter(EFlightCalculationType.Main);
                // Adapter progress is forwarded from here on; Close removes this handler.
                m_Adapter.ProgressEvent += HandleProgressEvent;
            }
            catch (Exception exception)
            {
                // Failures are logged and rethrown, so no calculator is constructed without an
                // adapter; the finally block still releases the mutex.
                m_Logger.CriticalError("An exception occurred while initialising the calculation adapter.", exception);
                throw exception;
            }
            finally
            {
                m_AdapterMutex?.ReleaseMutex();
            }
        }

        /// <summary>
        /// Relays adapter progress to the base class's progress event, so callers subscribe to the
        /// calculator rather than to the adapter.
        /// </summary>
        private void HandleProgressEvent(object sender, ASProgressEventArgs args)
        {
            RaiseProgressEvent(args.Progress);
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Closes the adapter once. A null mutex means Close already ran, so repeated calls return
        /// at once. If the mutex can't be taken within c_Timeout, Close returns without closing
        /// anything, and it can be called again later.
        /// </summary>
        public override void Close()
        {
            if (m_AdapterMutex == null)
            {
                return;
            }

            if (!m_AdapterMutex.WaitOne(c_Timeout))
            {
                return;
            }

            try
            {
                if (m_Adapter != null)
                {
                    // Unsubscribe first so no further progress from this adapter is forwarded once
                    // it is closed.
                    m_Adapter.ProgressEvent -= HandleProgressEvent;
                    m_Adapter.Close();
                }
            }
            catch (Exception exception)
            {
                // Any adapter failure is wrapped in PPSFlightCalculatorAdapterException; the
                // finally block still releases and disposes the mutex.
                throw new PPSFlightCalculatorAdapterException(exception);
            }
            finally
            {
                // Release must precede Dispose because this thread still owns the mutex. Nulling
                // the field turns later Close calls into no-ops. CalculateRouteCompareData and
                // CalculateFlightLog call WaitOne on this field, so they must not run after Close.
                if (m_AdapterMutex != null)
                {
                    m_AdapterMutex.ReleaseMutex();
                    m_AdapterMutex.Dispose();
                    m_AdapterMutex = null;
                }
            }
        }

        /// <summary>
        /// Supplies the concrete adapter. It is called once, from the constructor, with
        /// EFlightCalculationType.Main.
        /// </summary>
        protected abstract IFlightCalculatorAdapter createAdapter(EFlightCalculationType flightCalculationType);

        /// <summary>
        /// Synchronous comparison that runs CalculateRouteCompareData for each route in turn.
        /// Returns false if any route fails the pre-check or its calculation returns false. An
        /// exception is logged and the loop moves on without changing the result. Example: with
        /// three routes where the second times out on the mutex, the result is false and routes one
        /// and three are still filled in.
        /// </summary>
        public override bool CompareRoutesOld(EFlightSpecification flightSpec, List<EFlightRoute> routes,
                                            Action<ASException> callBack,
                                            EFlightCalculationType flightCalculationType,
                                            Action<Guid> routeCompareCompletedCallBack, Guid routeCompareGuid)
        {
            var result = true;

            foreach (var route in routes)
            {
                // Clears cost, time and overflight results so a route that fails below keeps none
                // from an earlier comparison. Fuel is reset to zero in the aircraft type's weight
                // unit; distance and optimized flight level are not reset here.
                route.RouteTotalFlightCost = null;
                route.RouteAircraftFuel = ASMass.Create(0, flightSpec.Aircraft.Type.WeightUnit);
                route.RouteTime = null;
                route.RouteAircraftCost = null;
                route.RouteAircraftFuelCost = null;
                route.RouteOverflightCosts = null;
                route.RouteSummedOverflightCost = null;
                route.RouteTerminalChargeCost = null;

                if (!PreCheckBeforeCompare(route, flightSpec))
                {
                    result = false;
                    continue;
                }

                try
                {
                    if (!CalculateRouteCompareData(flightSpec, route, flightCalculationType))
                    {
                        result = false;
                        continue;
                    }
                }
                catch (ASAircraftDataLoadException exception)
                {
                    m_Logger.CriticalError("COMPARE - Could not compare routes because Aircraft is not specified.", exception);
                    
                }
                catch (Exception exception)
                {
                    m_Logger.CriticalError("COMPARE - Could not compare route because.... ", exception);
                }
            }

            return result;
        }

        /// <summary>
        /// True only when the specification is present, valid and has an aircraft state, and the
        /// route is not null. A route that fails gets no adapter call.
        /// </summary>
        private bool PreCheckBeforeCompare(EFlightRoute route, EFlightSpecification flightSpec)
        {
            if (flightSpec == null)
                return false;

            if (!flightSpec.IsValid)
                return false;

            if (flightSpec.AircraftState == null)
                return false;

            if (route == null)
                return false;

            return true;
        }

        /// <summary>
        /// Asynchronous comparison: checks the specification once, hands each route to the
        /// calculation manager on its own task, and returns true at once without waiting.
        /// GetRouteComparisonData later writes the results onto each route, and the tasks wait on
        /// the adapter mutex, so the adapter runs one route at a time. Returns false only for an
        /// invalid specification or one without an aircraft or aircraft state.
        /// </summary>
        public override bool CompareRoutes(EFlightSpecification flightSpec, List<EFlightRoute> routes,
                                            Action<ASException> callBack,
                                            EFlightCalculationType flightCalculationType,
                                            Action<Guid> routeCompareCompletedCallBack, Guid routeCompareGuid)
        {
            if (!flightSpec.IsValid)
            {
                return false;
            }

            if (flightSpec.Aircraft == null)
            {
                return false;
            }

            if (flightSpec.AircraftState == null)
            {
                return false;
            }

            foreach (var route in routes)
            {

                // Since C# 5 the foreach variable is fresh per iteration, so each task captures
                // its own route. The task's return value is discarded.
                Task.Factory.StartNew(() =>
                {
                    return PPSEXECalculationManagerLocator.PPSEXECalculationManager.RequestCompareCalculation(flightSpec, route,
                        GetRouteComparisonData, HandleRouteCompareComplete);
                });

            }

            return true;
        }

        private void HandleRouteCompareComplete(IPPSEXECalculation calculation)
        {
            var ex = calculation?.Exception;
        }

        /// <summary>
        /// Calculation delegate for CompareRoutes. It always runs CalculateRouteCompareData with
        /// RouteCompareSimple, whatever calculationType is passed. Exceptions are logged, and the
        /// method returns null; the useful output is the set of figures written onto flightRoute. A
        /// false result from the calculation, such as a mutex timeout, is not reported.
        /// </summary>
        private IFlightLog GetRouteComparisonData(IEFlightSpecification flightSpecification, EFlightRoute flightRoute,
                                                EFlightCalculationType calculationType)
        {
            try
            {
                CalculateRouteCompareData(flightSpecification, flightRoute, EFlightCalculationType.RouteCompareSimple);
            }
            catch (ASAircraftDataLoadException exception)
            {
                m_Logger.CriticalError("COMPARE - Could not compare routes because Aircraft is not specified.", exception);
			}
            catch (Exception exception)
            {
                m_Logger.CriticalError("COMPARE - Could not compare route because.... ", exception);
			}

			return null;
        }

        /// <summary>
        /// Runs one adapter calculation under the mutex and copies its results onto the route:
        /// optimized flight level, trip fuel, destination time, distance, aircraft and fuel cost,
        /// overflight costs and, for PDP calculations, fuel and time packages. Returns false only
        /// when the mutex can't be taken. A missing flight log or trip package returns true and
        /// leaves the route untouched.
        /// </summary>
        public override bool CalculateRouteCompareData(IEFlightSpecification flightSpecification, EFlightRoute route,
                                                    EFlightCalculationType calculationType)
        {
            // The direct cast throws InvalidCastException for any other IEFlightSpecification
            // implementation.
            var flightSpec = (EFlightSpecification)flightSpecification;
            IFlightCalculatorAdapter adapter = null;

            if (!m_AdapterMutex.WaitOne(c_Timeout))
            {
                m_Logger.CriticalError("CalculateFlightRoute: An error occurred while trying to access the calculation engine for route comparison.");
                return false;
            }

            // The adapter is read only after the mutex is acquired, so Close can't be closing it
            // at the same time.
            adapter = m_Adapter;
            try
            {
                var flightlog = adapter.CalculateFinalizedFlightLog(flightSpec, route, calculationType) as EFlightLog;

                if (flightlog == null || flightlog.TripPackage == null)
                    return true;

                // For simple flightlevel optimization.
                if (flightSpec.FlightLevelOptimizationSpecification.EnableFlightlevelOptimization && route != null && !route.ATCRoute.Contains("F999"))
                {
                    // Runs only when optimization is enabled and the route's ATC string doesn't
                    // contain "F999". The lowest-cost entry between the route's minimum and
                    // maximum flight levels is used only if the specification accepts that level;
                    // otherwise OptimizedFlightLevel keeps its previous value.
                    var flOpt = flightlog.FlightLevelOptimizationData.MainData.GetValidLowestCostEntry(route.MinimumFlightLevel,
                                                                                                        route.MaximumFlightLevel);
                    if (flOpt != null && flightSpec.IsValidFlightLevel(flOpt.FlightLevel))
                        route.OptimizedFlightLevel = flOpt.FlightLevel;
                }

                route.RouteAircraftFuel = flightlog.TripPackage.FuelPackage.TripFuel;
                route.RouteTime = flightlog.TripPackage.TimePackage.DestinationTime;

                if (flightlog.MainLogContent != null && flightlog.MainLogContent.MainLog != null)
                {
                    var distAsString = flightlog.MainLogContent.MainLog.DISTNM;
                    // int.TryParse with default styles accepts only whole numbers, so a value such
                    // as "412.5" or an empty field leaves RouteDistance unchanged.
                    if (!string.IsNullOrEmpty(distAsString) && int.TryParse(distAsString, out int dist))
                    {
                        route.RouteDistance = ASLength.Create(new NauticalMile(), dist);
                    }
                }

                var defaultCurrency = flightSpec.DefaultCurrencyUnit;
                // Hourly operational cost times flight hours. Example: 2,500 per hour over 1.5 h
                // gives 3,750 in the default currency.
                route.RouteAircraftCost = ASMoney.Create(defaultCurrency,
                                           flightSpec.Aircraft.OperationalCost * route.RouteTime.In(new Hour()));

                
                // When the configuration says to use the global price, the specification's
                // FuelCostPerGallon is kept. Otherwise a positive DepartureFuelPrice is divided by
                // 100, so 450 becomes 4.50 in the default currency; a zero or negative price keeps
                // FuelCostPerGallon.
                var isPriceValid = GetConfiguration(flightSpec.User).FuelPrices.ShouldUseGlobalFuelPriceForRouteCompareBool;
                var customFuelPrice = flightSpec.FuelCostPerGallon;

                if(!isPriceValid && flightSpec.DepartureFuelPrice > 0)
                {
					customFuelPrice = ASMoney.Create(defaultCurrency, flightSpec.DepartureFuelPrice / 100);
                }


				// Divides the per-gallon price by the configured jet fuel density in pounds per US
				// gallon to get a price per pound, then multiplies by trip fuel in pounds at four
				// decimals. Example: 4.50 per gallon at 6.0 lb per gallon is 0.75 per pound, so
				// 10,000 lb costs 7,500.
				var routeAircraftFuelCostForOneGallon = customFuelPrice / ASConfiguration.EApplication.GenericInstance.ApplicationSettings.JetFuelDensityLbsPerUsGallon;

                route.RouteAircraftFuelCost = routeAircraftFuelCostForOneGallon *
                                              route.RouteAircraftFuel.In(new Pound(), 4);

                // Overflight fields are assigned only when the result has at least one cost entry.
                // Otherwise they keep the nulls set by CompareRoutesOld, or whatever values they
                // held before.
                var overflightcosts = CalculateOverflightCost(flightSpec, route, defaultCurrency);
                if (overflightcosts != null && overflightcosts.OverflightCosts.Any())
                {
                    route.RouteOverflightCosts = overflightcosts.OverflightCosts;
                    route.RouteSummedOverflightCost = overflightcosts.SummedOverflightCost;
                    route.RouteTerminalChargeCost = overflightcosts.TerminalChargeCost;
                    route.RouteTotalFlightCost = overflightcosts.TotalFlightCost;
                }

                // PDP calculation types also keep the fuel breakdown plus trip and final-reserve
                // times. Only the baseline run records its total fuel as BaseLineActualFuel; a
                // point-candidate run builds a fresh package without it.
                if (calculationType == EFlightCalculationType.PDPBaselineCalculation ||
                    calculationType == EFlightCalculationType.PDPPointCandidateCalculation)
                {
                    route.PDPFuelPackage = new EPDPFuelPackage
                    {
                        TaxiFuel = flightlog.TripPackage.FuelPackage.TaxiFuel,
                        TripFuel = flightlog.TripPackage.FuelPackage.TripFuel,
                        ContingencyFuel = flightlog.TripPackage.FuelPackage.ContingencyFuel,
                        FinalReserveFuel = flightlog.TripPackage.FuelPackage.FinalReserve,
                        TotalFuel = flightlog.TripPackage.FuelPackage.TotalFuel
                    };

                    if (calculationType == EFlightCalculationType.PDPBaselineCalculation)
                        route.PDPFuelPackage.BaseLineActualFuel = flightlog.TripPackage.FuelPackage.TotalFuel;

                    route.PDPTimePackage = new EPDPTimePackage
                    {
                        FinalReservesTime = flightlog.TripPackage.TimePackage.FinalReservesTime,
                        TripTime = flightlog.TripPackage.TimePackage.DestinationTime
                    };
                }

            }
			catch (ASFlightErrorCalculationException errorEx)
			{
				// Rethrown as a new exception carrying only the message. Any other exception is
				// logged at debug level and rethrown unchanged.
				throw new ASFlightErrorCalculationException(errorEx.Message);
			}
			catch (Exception ex )
            {
                m_Logger.DebugFormat("Error occurred during route comparison: {0}", ex.ToString());
                throw;
            }
            finally
            {
                // Runs on every exit, including the early return true, because the WaitOne above
                // succeeded on this thread.
                if (m_AdapterMutex != null) m_AdapterMutex.ReleaseMutex();
            }
            return true;
        }

        /// <summary>
        /// Gets the overflight cost calculator for the departure time and user, then prices the
        /// route from its airports, flight level, ATC route, aircraft ICAO type and maximum
        /// take-off mass in whole pounds. A route error message from the calculator replaces the
        /// route's overflight message as an ERROR. Any exception is logged and an empty
        /// FlightCostResult is returned; callers keep only results that contain cost entries.
        /// </summary>
        private IFlightCostResult CalculateOverflightCost(EFlightSpecification flightSpec, EFlightRoute route, ICurrencyUnit currency)
        {
            try
            {
                IOverflightCostCalculator calculator =
                    RouteCalculationManager.GetOverflightCostCalculator(flightSpec.DepartureTime, flightSpec.User);

                var departureIcaoId = route.DepartureAirport.Airport.Identifier;
                var destinationIcaoId = route.DestinationAirport.Airport.Identifier;
                var flightLevel = route.FlightLevel;
                var atcRoute = route.ATCRoute;
                var aircraftType = flightSpec.Aircraft.Type.ICAOId;
                // Math.Round rounds halves to even before the cast to int.
                var aircraftMaxTakeOfMass = (int)Math.Round(flightSpec.Aircraft.Type.MaxTakeOffMass.In(new Pound(), -1));

                var calculationResult = calculator.CalculateOverflightCost(departureIcaoId, destinationIcaoId, flightLevel,
                                                                            atcRoute, aircraftType, aircraftMaxTakeOfMass,
                                                                            currency);

                if(calculationResult != null && !string.IsNullOrEmpty(calculationResult.RouteErrorMessage))
                {
                    route.RouteMessageRemove("OverFlightCost");
                    route.RouteMessageAdd($"Overflight Cost - {calculationResult.RouteErrorMessage}", RouteMessageType.ERROR, "OverflightCost");
                }

                return calculationResult;
            }
            catch (Exception exception)
            {
                m_Logger.CriticalError("Overflight calculation failed.", exception);
                return new BusinessLogic.OverflightCost.Model.FlightCostResult();
            }
        }

        #endregion


        /// <summary>
        /// Full calculation under the mutex. Returns null for a null or invalid specification, an
        /// unlicensed one, or an aircraft data load failure. Throws if the mutex isn't acquired
        /// within c_Timeout or the FMS provider is invalid. Otherwise it calculates the log,
        /// applies offload handling, writes fuel, time and cost figures onto the route, restores
        /// ballast tanks, rewrites main-log codes and records telemetry, in that order. The order
        /// matters because FixMainlogContent reads the ramp fuel tanks that the restore step may
        /// change.
        /// </summary>
        public override IFlightLog CalculateFlightLog(IEFlightSpecification flightSpecification,
                                                    EFlightRoute flightRoute,
                                                    EFlightCalculationType flightCalculationType)
        {
            // A null specification casts to null and returns null below; any other
            // IEFlightSpecification type throws InvalidCastException.
            var flightSpec = (EFlightSpecification)flightSpecification;

            if (!m_AdapterMutex.WaitOne(c_Timeout))
            {
                throw new PPSFlightCalculatorAdapterException("Timed out while waiting for mutex");
            }

            try
            {
                if (flightSpec == null || (!flightSpec.IsValid))
                {
                    return null;
                }

                if (!IsLicensed(flightSpec))
                {
                    return null;
                }

                if (!flightSpec.IsFMSProviderValid) throw new ASFlightSettingException(FlightSpecificationErrorTexts.ErrorFMSProviders);

				ICurrencyUnit defaultCurrency = flightSpec.DefaultCurrencyUnit;

                // Overflight costs are priced only when the route has none yet, so figures already
                // set by a route comparison are reused rather than recalculated.
                if (flightRoute != null && flightRoute.RouteOverflightCosts == null)
                {
                    IFlightCostResult overflightcosts = CalculateOverflightCost(flightSpec, flightRoute, defaultCurrency);
                    if (overflightcosts != null && overflightcosts.OverflightCosts.Any())
                    {
                        flightRoute.RouteOverflightCosts = overflightcosts.OverflightCosts;
                        flightRoute.RouteSummedOverflightCost = overflightcosts.SummedOverflightCost;
                        flightRoute.RouteTerminalChargeCost = overflightcosts.TerminalChargeCost;
                        flightRoute.RouteTotalFlightCost = overflightcosts.TotalFlightCost;
                    }
                }

                // Direct cast, so an adapter that returns another IFlightLog type throws
                // InvalidCastException here.
                var flightlog = (EFlightLog)m_Adapter.CalculateFinalizedFlightLog(flightSpec, flightRoute, flightCalculationType);

                // Load type 1 runs the cargo offload and then the PAX offload, each taking the
                // previous result. Any other load type runs the general payload offload.
                if (flightSpec.SelectedLoadType.TypeId == 1)
                {
                    LoadOffloadHandler loadOffloadHandler = new LoadOffloadHandler(m_Adapter);

                    //Try to offload if the calculation do not fits
                    flightlog = loadOffloadHandler.TryToOffload_CARGO(flightSpec, flightRoute, flightlog, flightCalculationType);

                    PaxOffloadHandler paxOffLoadHandler = new PaxOffloadHandler(m_Adapter);

                    flightlog = paxOffLoadHandler.TryToOffload_PAX(flightSpec, flightRoute, flightCalculationType, flightlog);
                }
                else
                {
                    //Use the OffLoadhander without payload overburden check

                    LoadOffloadHandler loadOffloadHandler = new LoadOffloadHandler(m_Adapter);
                    flightlog = loadOffloadHandler.TryToOffload_Payload(flightSpec, flightRoute, flightlog, flightCalculationType);
                }

                if (flightlog == null)
                {
                    // Perform calculation with no load checking on maximum payload, PAX, cargo, fuel load, etc.
                    flightlog = (EFlightLog)m_Adapter.CalculateFinalizedFlightLog(flightSpec, flightRoute, flightCalculationType);
                }


                // Same route figures as CalculateRouteCompareData, written only when a trip
                // package and a route exist.
                if (flightlog != null && flightlog.TripPackage != null && flightRoute != null)
                {
                    flightRoute.RouteAircraftFuel = flightlog.TripPackage.FuelPackage.TripFuel;
                    flightRoute.RouteTime = flightlog.TripPackage.TimePackage.DestinationTime;
                    flightRoute.RouteAircraftCost = ASMoney.Create(defaultCurrency,
                                                flightSpec.Aircraft.OperationalCost * flightRoute.RouteTime.In(new Hour()));

                    var isPriceValid = GetConfiguration(flightSpec.User).FuelPrices.ShouldUseGlobalFuelPriceForRouteCompareBool;
                    var customFuelPrice = flightSpec.FuelCostPerGallon;

                    if (!isPriceValid && flightSpec.DepartureFuelPrice > 0)
                    {
                        customFuelPrice = ASMoney.Create(defaultCurrency, flightSpec.DepartureFuelPrice / 100);
                    }

                    // This path divides by the fixed 6.7, while CalculateRouteCompareData divides
                    // by the JetFuelDensityLbsPerUsGallon setting. The two paths give the same
                    // fuel cost only while that setting equals 6.7.
                    var routeAircraftFuelCostForOneGallon = customFuelPrice / 6.7; 
                    flightRoute.RouteAircraftFuelCost = routeAircraftFuelCostForOneGallon * flightRoute.RouteAircraftFuel.In(new Pound(), 4);
                }

                //This if statement is to avoid zero fuel problem throughout Modules.
                var initialFuelWeight = flightSpec.AircraftState.Structure.FuelTankList.TotalFuelWeight();
                var currentFuelWeight = flightlog.AircraftRampState.Structure.FuelTankList.TotalFuelWeight();

                // True when ramp fuel is less than 1 lb below the specification's fuel, or above
                // it, and the specification carries fuel. Example: 5,000 lb specified and 4,999.5
                // lb at ramp is a 0.5 lb difference, so tank amounts are copied back from the
                // specification.
                if (((initialFuelWeight - currentFuelWeight).In<Pound>() < 1) && initialFuelWeight.BaseValue > 0)
                {
                    // Tanks are matched by Specification.Id. Only specification tanks with a
                    // positive ballast amount overwrite the log tank's ballast and fuel amounts;
                    // tanks without a match are skipped.
                    if (flightSpec.AircraftState.Structure.FuelTankList is EFuelTankList fuelTankSpec &&
                        flightlog.AircraftRampState.Structure.FuelTankList is EFuelTankList fuelTankLog)
                    {
                        foreach (var fuelTank in fuelTankSpec)
                        {
                            //Finding the corresponding fuelTank of aircraft from flightLog.
                            var correspondingFuelTank = fuelTankLog?.Where(f => f.Specification.Id == fuelTank.Specification.Id).FirstOrDefault();

                            if (correspondingFuelTank != null && fuelTank.CurrentBallastAmount.BaseValue > 0)
                            {
                                correspondingFuelTank.CurrentBallastAmount = fuelTank.CurrentBallastAmount;
                                correspondingFuelTank.CurrentFuelAmount = fuelTank.CurrentFuelAmount;
                            }
                        }
                    }
                }

                FixMainlogContent(flightlog);
                TrackTelemetry(flightSpec.User, flightCalculationType, flightlog);

                return flightlog;
            }
            catch (ASAircraftDataLoadException exception)
            {
                // Aircraft data load failures return null. Every other exception reaches the
                // caller after the finally block releases the mutex.
                m_Logger.CriticalError("COMPARE - Could not compare routes because Aircraft is not specified.", exception);
                return null;
            }
            finally
            {
                if (m_AdapterMutex != null) m_AdapterMutex.ReleaseMutex();
            }
        }

        /// <summary>
        /// Builds an Account from the user's current account ICAO_ID and a User with the same name
        /// and password, then loads that user's configuration. Both cost paths call this on every
        /// calculation to read the fuel price setting.
        /// </summary>
        private Business.Configuration.Model.PPS8Configuration GetConfiguration(IUser user)
        {
            var account = new Account(user.CurrentAccount.ICAO_ID);
            var activeUser = new User(user.UserNameString, user.Password, account);
            var configuration = Config.GetConfiguration(activeUser);
            return configuration;
        }

        /// <summary>
        /// Sends telemetry only for Main, DispatchCalculation and ForceCalculation, and skips logs
        /// whose trimmed calculated ATC route equals EFlightRoute.DCTString, ignoring case. STD is
        /// the departure time as yyyyMMddHHmm and the duration is in whole minutes. TOW adds
        /// calculated payload to take-off mass in pounds, e.g. 60,000 + 4,000 gives "64000".
        /// </summary>
        private static void TrackTelemetry(IUser user, EFlightCalculationType flightCalculationType, EFlightLog flightlog)
        {
            switch (flightCalculationType)
            {
                case EFlightCalculationType.Main:
                case EFlightCalculationType.DispatchCalculation:
                case EFlightCalculationType.ForceCalculation:
                    break;

                default:
                    return;
            }

            if (flightlog.CalculatedATCRoute.Trim().Equals(EFlightRoute.DCTString, StringComparison.OrdinalIgnoreCase))
                return;

            var dict = new Dictionary<string, string>
            {
                { "CalcType", flightCalculationType.ToString() },
                { "Tail", flightlog.Aircraft.TailNumber },
                { "STD", flightlog.DepartureTime.ToString("yyyyMMddHHmm") },
                { "DEP", flightlog.DepartureAirport.Identifier },
                { "DEST", flightlog.DestinationAirport.Identifier },
                { "ATC", flightlog.CalculatedATCRoute },
                { "Route Duration in minutes",
                    ((int)Math.Round(flightlog.FlightDestinationTime.TimeSpan.TotalMinutes, 0)).ToString() },
                { "TOW in lbs",
                    ((int)Math.Round((flightlog.AircraftTakeoffMass + flightlog.CalculatedPayload).In<Pound>(), 0)).ToString() }
            };

            Telemetry.Track(user, "Calculate Flight", dict);
        }

        /// <summary>
        /// Rewrites the log's main-log text. It writes fuel tank amounts and the take-off, landing
        /// and zero-fuel centre-of-gravity arms into both "*" codes and "@@" codes, then adds the
        /// max-payload codes and appends a section built from every replacement's work log. The
        /// log's text is updated only by the final assignment, after which the helper saves a copy.
        /// </summary>
        private void FixMainlogContent(EFlightLog log)
        {
            var helper = MainLogDataHelperLocator.MainLogDataHelper;

            var mainLogReplaceInfos = new List<MainLogDataHelperWorkLog>();

            var mainLog = string.Copy(log.MainLogContent.MainlogFileContent);

            //fuel tanks
            var fuelTanks = ((log.AircraftRampState.Structure.FuelTankList as EFuelTankList).ToList());

            var valuesForFueltanks = new Dictionary<string, string>();
            // Produces exactly nine codes, FW1 to FW9, in tank-list order; missing tanks get "0"
            // and tanks beyond the ninth are not written. Example: with three tanks, FW1 to FW3
            // come from their amounts and FW4 to FW9 are "0".
            for (int i = 1; i <= 9; i++)
            {
                string value = "";
                string auto = "FW" + i.ToString();

                if (fuelTanks.Count > i - 1)
                {
                    // Fuel amount in the aircraft type's weight unit with zero decimals.
                    value = (fuelTanks[i - 1].CurrentFuelAmount.In(log.AircraftRampState.Aircraft.Type.WeightUnit, 0)).ToString();
                }
                else
                {
                    value = "0";
                }
                valuesForFueltanks.Add(auto, value);
            }

            // replace with real weight on main.log
            foreach (var item in valuesForFueltanks)
            {
                //replace '*' formatted data
                mainLog = helper.ReplaceStarCodeWithValue(mainLog, "*" + item.Key, item.Value, 6, false, out MainLogDataHelperWorkLog workLog);
                // Each replacement's work log is collected for the section appended at the end.
                mainLogReplaceInfos.Add(workLog);

                //add '@@' formatted data to mainlog
                mainLog = helper.AddOrReplaceSingleAtAtCodeValue(mainLog, "@@" + item.Key, item.Value, out MainLogDataHelperWorkLog atatCodeLog);
                mainLogReplaceInfos.Add(atatCodeLog);
            }

            //TAKE OFF STATE
            var minTomArm = Math.Round(log.AircraftTakeoffState.CalculateMinArm().BaseValue, 2);
            // Arms are rounded to two decimals here; the status bar uses these values, while the
            // codes below format them to one decimal.
            var maxTomArm = Math.Round(log.AircraftTakeoffState.CalculateMaxArm().BaseValue, 2);
            var actualTomArm = Math.Round(log.AircraftTakeoffState.CalculateCenterOfGravity().BaseValue, 2);

            //BRCA
            var TOM_status = CreateStatusTextOfActualArm(minTomArm, actualTomArm, maxTomArm, 'T', "TOM out of trim");
            // The status bar is 22 characters, matching the width 22 passed for the "$" codes;
            // min, actual and max values use width 6.
            mainLog = helper.ReplaceStarCodeWithValue(mainLog, "*TA$", TOM_status, 22, false, out MainLogDataHelperWorkLog brcaLogWorkLog_tom);
            mainLogReplaceInfos.Add(brcaLogWorkLog_tom);

            var TMA = FormatNumericValue(minTomArm, 1);
            mainLog = helper.ReplaceStarCodeWithValue(mainLog, "*TMA", TMA, 6, false, out MainLogDataHelperWorkLog tmaLogWorkLog_star);
            mainLogReplaceInfos.Add(tmaLogWorkLog_star);

            mainLog = helper.AddOrReplaceSingleAtAtCodeValue(mainLog, "@@TMA", TMA, out MainLogDataHelperWorkLog tmaLogWorkLog_atat);
            mainLogReplaceInfos.Add(tmaLogWorkLog_atat);

            var TAA = FormatNumericValue(actualTomArm, 1);
            mainLog = helper.ReplaceStarCodeWithValue(mainLog, "*TAA", TAA, 6, false, out MainLogDataHelperWorkLog aaLogWorkLog_star);
            mainLogReplaceInfos.Add(aaLogWorkLog_star);

            mainLog = helper.AddOrReplaceSingleAtAtCodeValue(mainLog, "@@TAA", TAA, out MainLogDataHelperWorkLog aaLogWorkLog_atat);
            mainLogReplaceInfos.Add(aaLogWorkLog_atat);

            var TXA = FormatNumericValue(maxTomArm, 1);
            mainLog = helper.ReplaceStarCodeWithValue(mainLog, "*TXA", TXA, 6, false, out MainLogDataHelperWorkLog txLogWorkLog_star);
            mainLogReplaceInfos.Add(txLogWorkLog_star);

            mainLog = helper.AddOrReplaceSingleAtAtCodeValue(mainLog, "@@TXA", TXA, out MainLogDataHelperWorkLog txLogWorkLog_atat);
            mainLogReplaceInfos.Add(txLogWorkLog_atat);

            //LANDING STATE
            var minLmArm = Math.Round(log.AircraftLandingState.CalculateMinArm().BaseValue, 2);
            var maxLmArm = Math.Round(log.AircraftLandingState.CalculateMaxArm().BaseValue, 2);
            var actualLmArm = Math.Round(log.AircraftLandingState.CalculateCenterOfGravity().BaseValue, 2);

            // Landing repeats the take-off pattern, with the sign 'L' and the E-prefixed codes.
            var LM_status = CreateStatusTextOfActualArm(minLmArm, actualLmArm, maxLmArm, 'L', "LM  out of trim");
            mainLog = helper.ReplaceStarCodeWithValue(mainLog, "*EA$", LM_status, 22, false, out MainLogDataHelperWorkLog brcaLogWorkLog_lm);
            mainLogReplaceInfos.Add(brcaLogWorkLog_lm);

            var EMA = FormatNumericValue(minLmArm, 1);
            mainLog = helper.ReplaceStarCodeWithValue(mainLog, "*EMA", EMA, 6, false, out MainLogDataHelperWorkLog emaLogWorkLog_star);
            mainLogReplaceInfos.Add(emaLogWorkLog_star);

            mainLog = helper.AddOrReplaceSingleAtAtCodeValue(mainLog, "@@EMA", EMA, out MainLogDataHelperWorkLog emaLogWorkLog_atat);
            mainLogReplaceInfos.Add(emaLogWorkLog_atat);

            var EAA = FormatNumericValue(actualLmArm, 1);
            mainLog = helper.ReplaceStarCodeWithValue(mainLog, "*EAA", EAA, 6, false, out MainLogDataHelperWorkLog eaaLogWorkLog_star);
            mainLogReplaceInfos.Add(eaaLogWorkLog_star);

            mainLog = helper.AddOrReplaceSingleAtAtCodeValue(mainLog, "@@EAA", EAA, out MainLogDataHelperWorkLog eaaLogWorkLog_atat);
            mainLogReplaceInfos.Add(eaaLogWorkLog_atat);

            var EXA = FormatNumericValue(maxLmArm, 1);
            mainLog = helper.ReplaceStarCodeWithValue(mainLog, "*EXA", EXA, 6, false, out MainLogDataHelperWorkLog exLogWorkLog_star);
            mainLogReplaceInfos.Add(exLogWorkLog_star);

            mainLog = helper.AddOrReplaceSingleAtAtCodeValue(mainLog, "@@EXA", EXA, out MainLogDataHelperWorkLog exLogWorkLog_atat);
            mainLogReplaceInfos.Add(exLogWorkLog_atat);

            //ZERO FUAL STATE
            var minZfmArm = Math.Round(log.Parrent.AircraftState.CalculateMinArm().BaseValue, 2);
            // Zero-fuel arms come from log.Parrent.AircraftState rather than from a state on the
            // log itself. They use the sign 'Z' and the Z-prefixed codes.
            var maxZfmArm = Math.Round(log.Parrent.AircraftState.CalculateMaxArm().BaseValue, 2);
            var actualZfmArm = Math.Round(log.Parrent.AircraftState.CalculateCenterOfGravity().BaseValue, 2);

            var ZFM_status = CreateStatusTextOfActualArm(minZfmArm, actualZfmArm, maxZfmArm, 'Z', "ZFM out of trim");
            mainLog = helper.ReplaceStarCodeWithValue(mainLog, "*ZA$", ZFM_status, 22, false, out MainLogDataHelperWorkLog brcaLogWorkLog_zfm);
            mainLogReplaceInfos.Add(brcaLogWorkLog_zfm);

            var ZMA = FormatNumericValue(minZfmArm, 1);
            mainLog = helper.ReplaceStarCodeWithValue(mainLog, "*ZMA", ZMA, 6, false, out MainLogDataHelperWorkLog zmaLogWorkLog_star);
            mainLogReplaceInfos.Add(zmaLogWorkLog_star);

            mainLog = helper.AddOrReplaceSingleAtAtCodeValue(mainLog, "@@ZMA", ZMA, out MainLogDataHelperWorkLog zmaLogWorkLog_atat);
            mainLogReplaceInfos.Add(zmaLogWorkLog_atat);

            var ZAA = FormatNumericValue(actualZfmArm, 1);
            mainLog = helper.ReplaceStarCodeWithValue(mainLog, "*ZAA", ZAA, 6, false, out MainLogDataHelperWorkLog zaaLogWorkLog_star);
            mainLogReplaceInfos.Add(zaaLogWorkLog_star);

            mainLog = helper.AddOrReplaceSingleAtAtCodeValue(mainLog, "@@ZAA", ZAA, out MainLogDataHelperWorkLog zaaLogWorkLog_atat);
            mainLogReplaceInfos.Add(zaaLogWorkLog_atat);

            var ZXA = FormatNumericValue(maxZfmArm, 1);
            mainLog = helper.ReplaceStarCodeWithValue(mainLog, "*ZXA", ZXA, 6, false, out MainLogDataHelperWorkLog zxLogWorkLog_star);
            mainLogReplaceInfos.Add(zxLogWorkLog_star);

            mainLog = helper.AddOrReplaceSingleAtAtCodeValue(mainLog, "@@ZXA", ZXA, out MainLogDataHelperWorkLog zxLogWorkLog_atat);
            mainLogReplaceInfos.Add(zxLogWorkLog_atat);

            // Max-payload codes are added after the arm codes, so their work logs join the same
            // list before the section is appended.
            mainLog = AddOrReplaceMaxPayloadAtAtCodeValues(mainLog, log, mainLogReplaceInfos);

            mainLog = helper.AddOrAppendWorkLogSection(mainLog, mainLogReplaceInfos, out List<MainLogDataHelperWorkLog> mainLogAddInfos);
            log.MainLogContent.MainlogFileContent = mainLog;
            helper.SaveCopyOfMainLog(log);
        }

        /// <summary>
        /// create calculated arm on trimbar
        /// </summary>
        /// <param name="sign">'T','L','Z'</param>
        /// <param name="outOfRange">create info when result is out of range</param>
        private string CreateStatusTextOfActualArm(double minValue, double actualValue, double maxValue, char sign, string outOfRange)
        {
            // Inside the open interval (min, max) this builds a 22-character bar: the top
            // character at position 1, bottom at 22, the sign at addingPosition, and hyphens
            // elsewhere. addingPosition is the truncated 20 × fraction + 2, which stays within
            // 2..21, so the sign never replaces an end. Example: min 10, actual 15, max 20 gives
            // 20 × 0.5 + 2 = 12.
            string retval = string.Empty;

            char top = Convert.ToChar(195);
            char hyphen = Convert.ToChar(196);
            char bottom = Convert.ToChar(180);

            // Strict comparisons make a value equal to min or max count as out of range, and min
            // equal to max never reaches the division.
            if (actualValue > minValue && actualValue < maxValue)
            {
                int addingPosition = (int)(20.0 * (actualValue - minValue) / (maxValue - minValue)) + 2;
                for (int i = 1; i < 23; i++)
                {
                    if (i == 1 || i == addingPosition || i == 22)
                    {
                        if (i == 1) retval += top.ToString();
                        if (i == addingPosition) retval += sign.ToString();
                        if (i == 22) retval += bottom.ToString();
                    }
                    else
                    {
                        retval += hyphen.ToString();
                    }
                }
            }
            else
            {
                // Gives top, two hyphens, the outOfRange text, three hyphens and bottom. With the
                // 15-character texts passed by FixMainlogContent, that is also 22 characters.
                retval = string.Format("{0}{1}{1}{2}{1}{1}{1}{3}", top, hyphen, outOfRange, bottom);
            }
            return retval;
        }

        /// <summary>
        /// Derives payload limits in whole pounds from the main log's mass fields and the trip
        /// package, writes each as an "@@" code, and writes the smallest positive one as
        /// MAXPAYLOAD. Fields that don't parse count as 0. Example: BOW 20,000, FUELACT_D 8,000,
        /// taxi 200, trip 5,000, MRAMP 40,000, MAXZEROFUELMASS 31,000, MTOW 39,800, MLW 35,000 and
        /// cargo 15,000 give 12,000, 11,000, 12,000, 12,200 and 15,000, so MAXPAYLOAD is 11,000.
        /// </summary>
        private string AddOrReplaceMaxPayloadAtAtCodeValues(string logData, EFlightLog log, List<MainLogDataHelperWorkLog> workLog)
        {
            var retval = string.Copy(logData);
            var helper = MainLogDataHelperLocator.MainLogDataHelper;

            int intPaxLoadBefor = ParseToASMassInPoundToIntValue(log.MainLogContent.MainLog.FUELACT_D);
            int intPaxLoadAfter = (int)Math.Round(log.TripPackage.FuelPackage.TaxiFuel.In<Pound>());

            int intFuelLoadBefor = (int)Math.Round(log.TripPackage.FuelPackage.TripFuel.In<Pound>());

            int intBow = ParseToASMassInPoundToIntValue(log.MainLogContent.MainLog.BOW);
            int intZfm = ParseToASMassInPoundToIntValue(log.MainLogContent.MainLog.ZFM);
            int intMaxzerofuelmass = ParseToASMassInPoundToIntValue(log.MainLogContent.MainLog.MAXZEROFUELMASS);
            int intMtow = ParseToASMassInPoundToIntValue(log.MainLogContent.MainLog.MTOW);
            int intMlw = ParseToASMassInPoundToIntValue(log.MainLogContent.MainLog.MLW);
            int intMramp = ParseToASMassInPoundToIntValue(log.MainLogContent.MainLog.MRAMP);




            ASMass addedActualCargoWeight =
                (log.AircraftRampState.Structure.CargoCompartmentList.TotalCargoWeight() +
                 log.AircraftRampState.Structure.CargoCompartmentList.TotalRemainingCapacity());



            // Each limit subtracts BOW and the fuel on board at that stage from a maximum mass:
            // FUELACT_D at ramp, FUELACT_D less taxi fuel at take-off, and that less trip fuel at
            // landing. The zero-fuel limit subtracts only BOW.
            int CargoAfterRamp = (intMramp - (intBow + intPaxLoadBefor));

            int CargoAfterZfm = (intMaxzerofuelmass - intBow);
            int CargoAfterTakeOff = (intMtow - (intBow + (intPaxLoadBefor - intPaxLoadAfter)));
            int maxCargoLoanding = (intMlw - (intBow + (intPaxLoadBefor - intPaxLoadAfter - intFuelLoadBefor)));

            int maxPaxLoaded = (int)Math.Round(addedActualCargoWeight.In<Pound>());

            // Starts at Int32.MaxValue and keeps the smallest positive limit; if none is positive,
            // MAXPAYLOAD is written as 2147483647.
            int value = Int32.MaxValue;

            if (maxPaxLoaded > 0 && maxPaxLoaded < value)
            {
                value = maxPaxLoaded;
            }
            if (CargoAfterZfm > 0 && CargoAfterZfm < value)
            {
                value = CargoAfterZfm;
            }
            if (CargoAfterTakeOff > 0 && CargoAfterTakeOff < value)
            {
                value = CargoAfterTakeOff;
            }
            if (maxCargoLoanding > 0 && maxCargoLoanding < value)
            {
                value = maxCargoLoanding;
            }
            if (CargoAfterRamp > 0 && CargoAfterRamp < value)
            {
                value = CargoAfterRamp;
            }

            MainLogDataHelperWorkLog logMax;
            // The individual limits are written as computed, including zero or negative values.
            retval = helper.AddOrReplaceSingleAtAtCodeValue(retval, "@@" + "MAXPAYLOAD", value.ToString(), out logMax);
            workLog.Add(logMax);
            MainLogDataHelperWorkLog logMzfm;
            retval = helper.AddOrReplaceSingleAtAtCodeValue(retval, "@@" + "MPLD_MZFM", CargoAfterZfm.ToString(), out logMzfm);
            workLog.Add(logMzfm);
            MainLogDataHelperWorkLog logMtom;
            retval = helper.AddOrReplaceSingleAtAtCodeValue(retval, "@@" + "MPLD_MTOM", CargoAfterTakeOff.ToString(), out logMtom);
            workLog.Add(logMtom);
            MainLogDataHelperWorkLog logMlm;
            retval = helper.AddOrReplaceSingleAtAtCodeValue(retval, "@@" + "MPLD_MLM", maxCargoLoanding.ToString(), out logMlm);
            workLog.Add(logMlm);
            MainLogDataHelperWorkLog logRamp;
            retval = helper.AddOrReplaceSingleAtAtCodeValue(retval, "@@" + "MPLD_MRMP", CargoAfterRamp.ToString(), out logRamp);
            workLog.Add(logRamp);
            MainLogDataHelperWorkLog logCargo;
            retval = helper.AddOrReplaceSingleAtAtCodeValue(retval, "@@" + "MPLD_MAX_CARGO", maxPaxLoaded.ToString(), out logCargo);
            workLog.Add(logCargo);

            return retval;
        }

        /// <summary>
        /// Parses with the invariant culture, so "1234.6" reads the same in every locale and rounds
        /// to 1235. Null, empty or unparseable text returns 0. Math.Round rounds halves to even, so
        /// 1234.5 gives 1234.
        /// </summary>
        private int ParseToASMassInPoundToIntValue(string valueString)
        {
            if (!double.TryParse(valueString, NumberStyles.Float, CultureInfo.InvariantCulture, out double value))
            {
                return 0;
            }
            return (int)Math.Round(ASMass.Create<Pound>(value).In<Pound>());
        }

        /// <summary>
        /// Fixed-point with the invariant culture, so the separator is always a dot; e.g. 12.34
        /// with one decimal gives "12.3".
        /// </summary>
        private string FormatNumericValue(double value, int numberOfDecimals = 2)
        {
            string format = "F" + numberOfDecimals.ToString();
            return value.ToString(format, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Observer callback that accepts every event and returns true without acting on it.
        /// </summary>
        public bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
        {
             return true;
        }

        /// <summary>
        /// Exceptions notified to this observer are logged.
        /// </summary>
        public void OnExceptionoccurred(ASException ex)
        {
            m_Logger.Warning(ex.Message, ex);
        }
    }


}
