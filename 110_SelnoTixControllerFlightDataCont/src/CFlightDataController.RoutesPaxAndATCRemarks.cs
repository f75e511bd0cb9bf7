/*
 * Exposes the current flight's route, passenger, load and ATC data to callers, mostly by reading
 * and writing FlightSpec, FlightLog and AircraftState. Route distances and times come from the
 * flight log's ramp and on-block events and from its trip time package, and fall back to zero when
 * these are missing. Passenger and load values go either to the compartment model or to flat
 * flight-spec fields, chosen by the selected load type id, and passenger counts are clamped by the
 * minimum equipment list pax limit. Risk assessment PDFs and ATC forms are built on background
 * threads, which store the resulting path and notify observers. The ATC remark, en-route
 * alternate, RAIM and SID/STAR lookups each turn a flag off after a failure, so later calls return
 * an empty list or null without asking the manager again.
 */
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using ASInterfaces.ManagerInterfaces;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows;
using SelnoTix.Business.Logic.Aviation.Route;
using SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver;
using SelnoTix.Controller.FlightDataController.Exceptions;
using SelnoTix.Controller.FlightDataController.MinimumEquipmentList;
using SelnoTix.Controller.DataController;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.Exceptions;
using SelnoTix.Domain.ASFlight.Entity.FlightEvent;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.RaimPrediction;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.RiskAssessment;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Route_entities;
using SelnoTix.Foundation.WX_NOTAM_Fetcher;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using CErrorController;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.Utility.WelnoRex;

namespace SelnoTix.Controller.FlightDataController
{
    public partial class CFlightDataController : CThreadedDataController, IFlightDataController
    {
        #region Properties
        /// <summary>
        /// Replaces any earlier PDP warning with a current one. The stored notification is
        /// withdrawn first. A new warning, carrying partOfWarning in its text, is raised only when
        /// the flight uses PDP planning and needs a recalculation or a reset. Its guid is kept so
        /// the next call can withdraw it.
        /// </summary>
        public void SetPDPWarning(string partOfWarning)
        {
            // An empty guid means no warning is outstanding. Clearing it after removal stops a
            // later call from removing the same notification twice.
            if (m_LastWarningMessagePDPGuid != System.Guid.Empty)
            {
                CErrorController.CInfoErrorController.Instance.RemoveNotification(m_LastWarningMessagePDPGuid);
                m_LastWarningMessagePDPGuid = System.Guid.Empty;
            }
            if (this.FlightSpec.IsPDPPlanningFlight)
            {
                if (FlightSpec.NeedPDPPlanningReCalc || FlightSpec.NeedPDPPlanningReset)
                {
                    string re = string.Format("Isolated Aerodrome PNR enabled - {0} => Need new calculation of Isolated Aerodrome PNR!", partOfWarning);
                    // The guid returned by SendMessage is what the next call passes to
                    // RemoveNotification.
                    m_LastWarningMessagePDPGuid = CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, re, this.FlightSpec?.UniqueId);
                }
            }

            return;
        }

        /// <summary>
        /// The getter returns the flight spec's PDP route cast to EPDPRoute. It returns null when
        /// there is no spec, no route, or a route of another type. The setter stores the route,
        /// copies its flight level into the PDP flight level, and only then raises the
        /// alternate-route change, so handlers already see the new level.
        /// </summary>
        public EPDPRoute SelectedRouteToPDPEnrouteAlternate
        {
            get
            {
                if(this.FlightSpec != null)
                {
                    var pDPRoute = FlightSpec.PDPRoute;

                    if (pDPRoute != null)
                        return pDPRoute as EPDPRoute;
                }
                return null;
            }
            set
            {
                // The setter has no null check, so it needs a loaded FlightSpec, unlike the
                // getter.
                this.FlightSpec.PDPRoute = value;
                UpdateFlightlevelPDPFromFlightRoute(FlightSpec.PDPRoute);
                RaiseAlternateRouteChanged();
            }
        }

        /// <summary>
        /// Copies the route's flight level to the PDP flight level with COMPANY as the source. It
        /// returns early when there is no spec or no route, when the route level is 0 (no level
        /// set), or when the spec says the PDP level should not follow route changes. Only a change
        /// from a non-zero level is announced: 0 to 350 stays silent, while 310 to 350 sends an
        /// information message.
        /// </summary>
        private void UpdateFlightlevelPDPFromFlightRoute(EFlightRoute newRoute)
        {
            if (FlightSpec == null || newRoute == null || newRoute.FlightLevel == 0 || !FlightSpec.ShouldFlightlevelPDPChangeDueToRouteChange)
            {
                return;
            }

            var oldFlightlevel = FlightSpec.FlightlevelPDP;
            FlightSpec.SetFlightLevelPDP(newRoute.FlightLevel, EFlightLevelSource.COMPANY);
            // The new level is read back from FlightSpec after setting it, so the message reports
            // what SetFlightLevelPDP actually stored rather than the route value.
            if (oldFlightlevel != 0 && oldFlightlevel != FlightSpec.FlightlevelPDP)
            {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Information, string.Format("Flightlevel to PDP Enroute Alternate has been changed from {0} to {1}", oldFlightlevel, FlightSpec.FlightlevelPDP));
            }
        }

        /// <summary>
        /// The on-block event carries the distance accumulated over the whole flight sequence.
        /// Without that event the result is 0 NM.
        /// </summary>
        public ASLength RouteDistance
        {
            get
            {
                if (blockEvent != null)
                {
                    return blockEvent.AccumulatedDistance;
                }
                return ASLength.Create(new NauticalMile(), 0);
            }            
        }

        /// <summary>
        /// Returns the on-block event of the flight log's sequence as EFlightEvent. It returns null
        /// when there is no log, no sequence, no event, or an event of another type.
        /// </summary>
        protected EFlightEvent blockEvent
        {
            get
            {
                if (FlightLog != null && FlightLog.GetFlightSequence() != null)
                {
                    var value = FlightLog?.GetFlightSequence()?.OnBlockEvent;
                    if (value != null)
                    {
                        return value as EFlightEvent;
                    }
                }
                return null;
            }
        }

        /// <summary>
        /// Same lookup as blockEvent, but for the sequence's ramp event.
        /// </summary>
        protected EFlightEvent rampEvent
        {
            get
            {
                if (FlightLog != null && FlightLog.GetFlightSequence() != null)
                {
                    var value = FlightLog?.GetFlightSequence()?.RampEvent;
                    if (value != null)
                    {
                        return value as EFlightEvent;
                    }
                }
                return null;
            }
        }

        /// <summary>
        /// Block time runs from leaving the ramp to entering on-block. For example, a ramp exit at
        /// 10:00 and a block entry at 12:35 give 2:35. Each event is read once into a local, and
        /// the result is a zero TimeSpan if either event is missing.
        /// </summary>
        public TimeSpan RouteTime
        {
            get
            {
                var iBlockEvent = blockEvent;
                var iRampEvent = rampEvent;

                if (iRampEvent != null && iBlockEvent != null)
                {

                    return (iBlockEvent.EntryTime - iRampEvent.ExitTime);
                }

                return new TimeSpan();
            }

        }
        /// <summary>
        /// Distance to the first alternate, taken from the flight log, or 0 NM when there is no
        /// log.
        /// </summary>
        public ASLength ALT1RouteDistance
        {
            get
            {
                if (FlightLog != null)
                {
                    return FlightLog.ALT1Distance;
                }
                return ASLength.Create(new NauticalMile(), 0);
            }
        }

        /// <summary>
        /// Only FlightLog is null-checked here, so a log without a TripPackage or TimePackage is
        /// not guarded.
        /// </summary>
        public TimeSpan ALT1RouteTime
        {
            get
            {
                if (FlightLog != null)
                {
                    return FlightLog.TripPackage.TimePackage.Alternate1Time.AsTimeSpan();
                }
                return new TimeSpan();
            }

        }

        /// <summary>
        /// Distance to the second alternate, from the flight log, or 0 NM without a log.
        /// </summary>
        public ASLength ALT2RouteDistance
        {
            get
            {
                if (FlightLog != null)
                {
                    return FlightLog.ALT2Distance;
                }
                return ASLength.Create(new NauticalMile(), 0);
            }
        }

        /// <summary>
        /// Same rule as ALT1RouteTime, using Alternate2Time.
        /// </summary>
        public TimeSpan ALT2RouteTime
        {
            get
            {
                if (FlightLog != null)
                {
                    return FlightLog.TripPackage.TimePackage.Alternate2Time.AsTimeSpan();
                }
                return new TimeSpan();
            }
        }

        /// <summary>
        /// Departure alternate distance from the flight log, or 0 NM without a log.
        /// </summary>
        public ASLength DALTRouteDistance
        {
            get
            {
                if (FlightLog != null)
                {
                    return FlightLog.DALTDistance;
                }
                return ASLength.Create(new NauticalMile(), 0);
            }

        }

        /// <summary>
        /// Unlike the ALT1 and ALT2 times, this also checks DepartureAlternateTime for null and
        /// returns a zero TimeSpan when there is none.
        /// </summary>
        public TimeSpan DALTRouteTime
        {
            get
            {

                if(FlightLog  != null && FlightLog.TripPackage.TimePackage.DepartureAlternateTime != null)
                {
                    return FlightLog.TripPackage.TimePackage.DepartureAlternateTime.AsTimeSpan();
                }

                return new TimeSpan();
            }
        }

        /// <summary>
        /// Routes drawn on the map, keyed by a caller-chosen index. Add, Remove and Clear change it
        /// only under MapVisualisationRoutes_LockObject.
        /// </summary>
        public Dictionary<int, EFlightRoute> MapVisualisationRoutes { get; set; }
        /// <summary>
        /// An index already in use keeps its current route, and no event is raised, so adding a
        /// duplicate index does nothing. The change event is raised while the lock is still held.
        /// </summary>
        public void AddRouteToMapVisualisationRoutes(int index, EFlightRoute route)
        {
            lock (MapVisualisationRoutes_LockObject)
            {
                if (!MapVisualisationRoutes.ContainsKey(index))
                {
                    MapVisualisationRoutes.Add(index, route);
                    RaiseShowRouteOnMapChangedEvent();
                }
            }
        }

        public void RemoveRouteFromMapVisualisationRoutes(EFlightRoute route)
        {
            // This method takes MapVisualisationRoutes_LockObject, like Add and Clear.
            // Route equality here is reference equality unless EFlightRoute overrides ==, and only
            // the first matching entry is removed.
            lock (MapVisualisationRoutes_LockObject)
            {
                // Any is checked first because FirstOrDefault returns a default pair with key 0
                // when nothing matches, which would remove an unrelated route stored at index 0.
                if (MapVisualisationRoutes.Any(r => r.Value == route))
                {
                    var key = MapVisualisationRoutes.FirstOrDefault(r => r.Value == route).Key;
                    MapVisualisationRoutes.Remove(key);
                    RaiseShowRouteOnMapChangedEvent();
                }
            }
        }

        /// <summary>
        /// The change event is raised even when the dictionary was already empty.
        /// </summary>
        public void ClearAllVisualisationRoutes()
        {
            lock (MapVisualisationRoutes_LockObject)
            {
                MapVisualisationRoutes.Clear();
                RaiseShowRouteOnMapChangedEvent();
            }
        }
        /// <summary>
        /// Builds flight rules for the requested route type and asks the route manager for company
        /// routes between the two airports. The call passes the SID/STAR specification and the
        /// dictionaries of SIDs and STARs not to use. Routes without a distance are resolved first
        /// so the manager can compare them, and the manager then picks the shortest. Any exception
        /// is logged and reported as an error, and the result is then null. The finally block runs
        /// on both paths but only acts when a route was chosen: it sets that route's speed to the
        /// aircraft's cruise speed at the route's flight level.
        /// </summary>
        private EFlightRoute GetShortestCompanyRoute(SpecificRouteType iRouteTypeFor, string iRouteTo, MRouteManager iRouteManager, EFlightSpecification iFlightSpec, IAirport iDepartureAirport, IAirport iDestinationAirport, IESIDSTARCalculationSpecification sidStarCalculationSpecification, Dictionary<string, List<string>> noUseSids, Dictionary<string, List<string>> noUseStars)
        {
            EFlightRoute _route = null;

            try
            {
                IEFlightRules _flightRules = EFlightRule.GetFlightRules(iRouteTypeFor, iFlightSpec);
                List<EFlightRoute> lstCompanyRoutes = iRouteManager.GetCompanyRoutes(iFlightSpec.Aircraft,
                                                                                        iFlightSpec.DepartureTime,
                                                                                        iDepartureAirport,
                                                                                        iDestinationAirport,
                                                                                        _flightRules,
                                                                                        iRouteTo,
                                                                                        sidStarCalculationSpecification,
                                                                                        noUseSids,
                                                                                        noUseStars);
                if (lstCompanyRoutes.Any())
                {
                    var lstCRoutes = new List<ECompanyFlightRoute>();
                    foreach (EFlightRoute route in lstCompanyRoutes)
                    {
                        // A zero distance marks a route that has not been resolved yet. If
                        // SetResolvedRoute fails, the distance stays zero.
                        if (route.RouteDistance == ASLength.Zero)
                        {
                            //Resolve the Route
                            IATCRouteResolverResult resolvedResult = new ATCRouteResolverResult();
                            var result = FlightRouteExtensionMethods.SetResolvedRoute(iFlightSpec.DepartureTime, iFlightSpec.User, route, ref resolvedResult);
                            if (result)
                            {
                                var atcRoutePoints = route.GetCompleteRoutePath();
                                // The last point's accumulated distance becomes the route distance
                                // in nautical miles. For example, a last point at 512.3 gives a
                                // distance of 512.3 NM.
                                route.RouteDistance = ASLength.Create(new NauticalMile(), atcRoutePoints.Last().Distance_accumulated);
                            }
                        }
                        lstCRoutes.Add(route as ECompanyFlightRoute);
                    }

                    _route = iRouteManager.SelectShortestCompanyRoute(lstCRoutes, iRouteTo);
                }
            }
            catch (Exception ex)
            {
                var message = "Error occurred while selecting route of type " + iRouteTypeFor + " for citypair <" + iDepartureAirport.Identifier + "-" + iDestinationAirport.Identifier + "> - Error: " + ex.Message;
                ASLogManager.Instance.GetLogger(typeof(FlightRouteExtensionMethods)).CriticalError(message, ex);
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, message, this.FlightSpec?.UniqueId);
            }
            finally
            {
                if(_route?.FlightRules != null)
                   _route.FlightRules.Speed = iFlightSpec.Aircraft.GetCruiseSpeed(_route.FlightLevel);
            }

            return _route;
        }

        /// <summary>
        /// Writes the count as adult passengers into the compartments, then assigns TotalPax. With
        /// load type 1, the TotalPax getter reads back the compartment total just written, so the
        /// setter sees no change and only marks the configuration as user-overridden. With other
        /// load types, the getter returns FlightSpec.TotalPax, so the value also passes through the
        /// MEL and seat caps.
        /// </summary>
        public void SetTotalAdultPax(int totalPax)
        {
            PerformanceReportLogger.Start(FlightSpec.Gufi, PerformanceActionType.SelectTotalPax, string.Format("Perform a change of total pax from Mass & Balance view", totalPax));
            AircraftState.Structure.PaxCompartmentList.SetPax(totalPax, PaxTypes.Adult, true);
            ASLogManager.Instance.GetLogger(typeof(CFlightDataController)).Debug("SetTotalAdultPax called - totalPax = " + totalPax.ToString());
            TotalPax = totalPax;
        }

        /// <summary>
        /// Sets one passenger type in the compartments. It does not touch TotalPax or the
        /// user-override flag, and it omits the third argument that SetTotalAdultPax passes.
        /// </summary>
        public void SetPax(int paxNumber, PaxTypes type)
        {
            PerformanceReportLogger.Start(FlightSpec.Gufi, PerformanceActionType.SelectPax, $"Perform a change of pax from Mass & Balance view - {paxNumber}");
            AircraftState.Structure.PaxCompartmentList.SetPax(paxNumber, type);
            ASLogManager.Instance.GetLogger(typeof(CFlightDataController)).Debug("SetPax called - paxNumber = " + paxNumber.ToString());
        }

        /// <summary>
        /// With load type id 1, the count comes from the compartment model, or 0 when that model is
        /// missing; other load types use FlightSpec.TotalPax. The setter first applies the MEL
        /// limit and then writes either to the compartments as Total or to the flat value, capped
        /// at the seat count. For example, 180 requested with an MEL limit of 150 and 140 seats
        /// becomes 150, and then 140 is stored.
        /// </summary>
        public int TotalPax
        {
            get 
            {

                if (this.FlightSpec.SelectedLoadType.TypeId == 1)
                {
                    if (AircraftState != null && AircraftState.Structure != null && AircraftState.Structure.PaxCompartmentList != null)
                        return AircraftState.Structure.PaxCompartmentList.TotalNumberOfPax();
                }

                else
                {
                    return FlightSpec.TotalPax;
                }
                return 0;
            }
            set
            {
                // The comparison uses the value before MEL capping, so a request equal to the
                // current total skips the MEL refresh entirely.
                if (value != TotalPax)
                {
                    value = CalculatePaxWithMel(value);

                    if (FlightSpec.SelectedLoadType.TypeId == 1)
                    {
                        if (AircraftState != null && AircraftState.Structure != null && AircraftState.Structure.PaxCompartmentList != null)
                            AircraftState.Structure.PaxCompartmentList.SetPax(value, PaxTypes.Total, true);
                    }
                    else
                    {
                        // Automatically reduce the Pax to fit the number of seats
                        if (value <= AircraftState.Structure.PaxCompartmentList.TotalNumberOfSeats())
                        {
                            FlightSpec.TotalPax = value;
                        }
                        else
                        {
                            FlightSpec.TotalPax = AircraftState.Structure.PaxCompartmentList.TotalNumberOfSeats();
                        }
                    }
                }

                // This is outside the if, so assigning the current value still marks the
                // configuration as overridden.
                this.HasUserOverridenDefaultAircraftConfiguration = true;
            }
        }
        
        /// <summary>
        /// Optionally refreshes the MEL specification, then clamps the count to the MEL pax limit
        /// and sets PaxLimitAdjusted. For example, 200 against a limit of 180 returns 180 and sets
        /// the flag. A count of 150 returns unchanged and leaves the flag as it was, without
        /// resetting it.
        /// </summary>
        private int CalculatePaxWithMel(int pax, bool updateMelSpecification = true)
        {
            if (updateMelSpecification)
                UpdateMelSpecification();

            if (FlightSpec.MelSpecification != null)
            {
                if (FlightSpec.MelSpecification.PaxLimit != null)
                {
                    if (pax > FlightSpec.MelSpecification.PaxLimit.Value.Value)
                    {
                        pax = FlightSpec.MelSpecification.PaxLimit.Value.Value;
                        FlightSpec.MelSpecification.PaxLimitAdjusted = true;
                    }
                }
            }
            return pax;
        }
        
        /// <summary>
        /// The handler receives m_KeepMELAdjusted, which is false only for the first update after
        /// it was last cleared. Every later call passes true.
        /// </summary>
        private void UpdateMelSpecification()
        {
            MinimumEquipmentListHandler.UpdateMelSpecification(this.FlightSpec, m_KeepMELAdjusted);
            if (m_KeepMELAdjusted == false)
                m_KeepMELAdjusted = true;
        }
        #region Risk Assessment

        public string RiskAssessmentPdfPath { get; set; }

        /// <summary>
        /// Runs only when both a flight spec and a selected route exist. Each call starts its own
        /// lowest-priority thread with a guid in its name, so several generations can overlap, and
        /// the path stored last is the one left behind.
        /// </summary>
        public void UpdateRiskAssesments()
        {
            if (this.FlightSpec != null && this.SelectedRoute != null)
            {
                Thread thread = new Thread(GenerateRiskAssessmentPdf)
                {
                    Name = "CFlightDataController.GenerateRiskAssessmentPdf" + Guid.NewGuid().ToString(),
                    Priority = ThreadPriority.Lowest
                };

                thread.Start(this);
            }
        }

        /// <summary>
        /// Runs on the worker thread. It reads the spec, route and route time from the controller
        /// passed in, and stores the path and notifies observers on that thread. On failure, the
        /// exception is logged, the user is warned, and a wrapped exception is sent, while
        /// RiskAssessmentPdfPath keeps its previous value.
        /// </summary>
        private void GenerateRiskAssessmentPdf(object obj)
        {
            CFlightDataController dataController = (CFlightDataController)obj;

            try
            {
                string path = MRiskAssessmentAdapter.GetRiskAssessmentPdf(dataController.FlightSpec, dataController.SelectedRoute, dataController.RouteTime);
                this.RiskAssessmentPdfPath = path;
                NotifyObservers(RiskAssessmentPdfPathChanged);
            }
            catch (Exception ex)
            {
                m_log.Warning("Exception during Risk Assessment PDF generation", ex);

                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, ErrorStrings.WARN_ERROR_GENERATING_RISKASSESSMENT_PDF, this.FlightSpec?.UniqueId);

                ASFlightDataControllerPDFException performancePdfException = new ASFlightDataControllerPDFException(ex);
                base.SendExceptionNotification(performancePdfException);
            }
        }

        /// <summary>
        /// Only raises the warning; it does not start or stop any generation.
        /// </summary>
        public void ShowRiskAssessmentGeneratingReportWarning()
        {
            CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, ErrorStrings.WARN_ERROR_GENERATING_RISKASSESSMENT_REPORT, this.FlightSpec?.UniqueId);
        }

        #endregion

        /// <summary>
        /// With load type 1, the getter prefers the cargo and luggage mass from the flight log's
        /// ramp state, then the current aircraft state, then 0 lb. Other load types return the flat
        /// PayLoad. The setter works inside a property transaction, always stores PayLoad, and
        /// marks the configuration as overridden before committing.
        /// </summary>
        public ASMass TotalLoad
        {
            get 
            {
                if (this.FlightSpec.SelectedLoadType.TypeId == 1)
                {
                    if (this.FlightLog != null)
                    {
                        // The calculated ramp state is used only when the masses are within limits
                        // or maximum cargo is requested. Otherwise the current aircraft state is
                        // read.
                        if (m_AreAircraftMassesWithinLimits || FlightSpec.ShouldCarryMaxCargo)
                            return this.FlightLog.AircraftRampState.Structure.CargoCompartmentList.TotalCargoLuggageWeight();
                    }

                    if (AircraftState != null && AircraftState.Structure != null && AircraftState.Structure.CargoCompartmentList != null)
                        return AircraftState.Structure.CargoCompartmentList.TotalCargoLuggageWeight();
                }
                else
                    return FlightSpec.PayLoad;
                return ASMass.Create(0, new Pound());
            }
            set
            {
                using (ASPropertyAutoTransaction tr = new ASPropertyAutoTransaction(this, "TotalLoad"))
                {
                    if (this.FlightSpec.SelectedLoadType.TypeId == 1)
                    {
                        if (AircraftState != null && AircraftState.Structure != null && AircraftState.Structure.CargoCompartmentList != null)
                        {
                            // Standard luggage and all cargo are cleared first, so the whole value
                            // ends up as a single Cargo entry. For example, 2000 lb gives 2000 lb
                            // of cargo and no luggage.
                            DisableStandardLuggage();
                            AircraftState.Structure.CargoCompartmentList.RemoveAllCargo();
                            AircraftState.Structure.CargoCompartmentList.SetWeight(value, CargoType.Cargo);
                        }
                    }
                    else
                    {
                        // Other load types only empty the compartments, so the mass lives in
                        // PayLoad alone.
                        if (AircraftState != null && AircraftState.Structure != null && AircraftState.Structure.CargoCompartmentList != null)
                        {
                            DisableStandardLuggage();
                            AircraftState.Structure.CargoCompartmentList.RemoveAllCargo();
                        }
                    }

                    this.FlightSpec.PayLoad = value;
                    this.HasUserOverridenDefaultAircraftConfiguration = true;

                    tr.Commit();
                }
            }
        }

        /// <summary>
        /// Turns off standard luggage on the passenger compartments and removes luggage from the
        /// cargo compartments. The guard checks CargoCompartmentList, but PaxCompartmentList is
        /// used as well.
        /// </summary>
        public void  DisableStandardLuggage()
        {
            if (AircraftState != null && AircraftState.Structure != null && AircraftState.Structure.CargoCompartmentList != null)
            {
                AircraftState.Structure.PaxCompartmentList.StandardLuggageEnabled = false;
                AircraftState.Structure.CargoCompartmentList.RemoveAllLuggage();
            }
        }
        public ASMass SelectedZeroFuelMass
        {
            get
            {
                return FlightSpec.SelectedZeroFuelMass;
            }
            set
            {
                FlightSpec.SelectedZeroFuelMass = value;
            }
        }

        #region Forecasted Magnetic Wind SelectionView

        
        /// <summary>
        /// Returns the "no upper winds" text while the fetcher reports DateTime.MinValue. Otherwise
        /// it reports the validity time as year, upper-case month abbreviation, day, hours and
        /// minutes, followed by UTC.
        /// </summary>
        public string GetForecastedWindsAvailability()
        {
            string uppWindAvailability = "No upper winds available";
            DateTime windDataAvailability = WX_NOTAM_Fetcher.GetWindDataAvailability();
            var validity = WX_NOTAM_Fetcher.GetWindDataAvailability().ToString("yyyy-MMM-dd HH:mm").ToUpper();

            if (windDataAvailability > DateTime.MinValue)
            {
                uppWindAvailability = "Upper winds valid to: " + validity + " UTC";
            }

            return uppWindAvailability;
        }

        /// <summary>
        /// Returns true only when wind data is valid strictly after the given time; an equal time
        /// counts as not available.
        /// </summary>
        public bool AreForecastedWindsAvailable(DateTime dateTimeValue)
        {
            bool availabilityValue = false;

            if (WX_NOTAM_Fetcher.GetWindDataAvailability() > dateTimeValue)
            {
                availabilityValue = true;
            }

            return availabilityValue;
        }

        #endregion Forecasted Magnetic Wind SelectionView


        #region ATC Remarks 
        public IEATCTypeOfFlight ATCTypeOfFlight
        {
            get
            {
                return this.FlightSpec.ATCTypeOfFlight;
            }
            set
            {
                this.FlightSpec.ATCTypeOfFlight = value;
            }
        }
        
        /// <summary>
        /// Every "RMK/" anywhere in the value is removed, not just a leading one. For example,
        /// "RMK/ABC RMK/DEF" is stored as "ABC DEF". Null and empty values are stored unchanged,
        /// inside the same transaction.
        /// </summary>
        public string ATCDispatcherOtherInfo
        {
            get
            {
                return this.FlightSpec.ATCDispatcherOtherInfoItem18;
            }
            set
            {
                using (ASPropertyAutoTransaction tr = ASPropertyAutoTransaction.BeginTransaction(this, "ATCDispatcherOtherInfoItem18"))
                {
                    // Remove RMK/ part if present when adding value to the model (since we add it always when present in displaying)
                    if(!String.IsNullOrEmpty(value))
                    {
                        value = value.Replace ("RMK/", "");
                    }

                    this.FlightSpec.ATCDispatcherOtherInfoItem18 = value;

                    tr.Commit();
                }
            }
        }

        public IEFlightATCItem18 ATCOtherInfoItem18
        {
            get
            {
                return this.FlightSpec.ATCOtherInfoItem18;
            }
        }

        /// <summary>
        /// Asks the remarks manager to combine remarks for the given spec. An invalid result is
        /// still returned, but its validation error is shown as a warning. On an exception, the
        /// user is warned, GetATCRemarks is switched off through m_atcMarksAvailable, and the
        /// spec's own ATCItem18 is returned. This method does not check that flag itself.
        /// </summary>
        public IEFlightATCItem18 GetCombinedATCRemarks(EFlightSpecification flightSpec)
        {
            try
            {
                IEFlightATCItem18 iteminfo = base.ATCRemarksManager.CreateCombinedATCRemarks(flightSpec);

                if (!iteminfo.IsValid)
                {
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, iteminfo.GetValidationError(), this.FlightSpec?.UniqueId);
                }

                return iteminfo;
            }
            catch (Exception ex)
            {
                m_log.Warning("Exception while loading ATC remarks", ex);

                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, ErrorStrings.WARN_ERROR_LOADING_ATC_REMARKS + " (" + ex.Message + ")", this.FlightSpec?.UniqueId);
                m_atcMarksAvailable = false;

                return flightSpec.ATCItem18;
            }
        }

        public string ATCPDFPath { get; set; }

        /// <summary>
        /// Each call starts a new lowest-priority thread that hands the dictionary to
        /// GenerateATCForm.
        /// </summary>
        public void StartATCFormGeneration(Dictionary<string, string> atcParams)
        {
            Thread thread = new Thread(GenerateATCForm)
            {
                Name = "CFlightDataController.StartATCFormGeneration" + Guid.NewGuid().ToString(),
                Priority = ThreadPriority.Lowest
            };
            thread.Start(atcParams);
            
        }
        /// <summary>
        /// A null argument throws ApplicationException before any work is done. Only
        /// ASFlightPDFGenerationException is caught: it is logged, wrapped and sent as a
        /// notification, and ATCPDFPath keeps its previous value. The method is public, so it can
        /// also be called directly on the caller's thread.
        /// </summary>
        public void GenerateATCForm(Object obj)
        {
            if (obj == null)
            {
                throw new ApplicationException();
            }

            Dictionary<string, string> atcParams = (Dictionary<string, string>)obj;
                        
            try
            {
                string path = m_documentMananger.GenerateATCForm(atcParams);
                ATCPDFPath = path;

                NotifyObservers(ATCPDFPathChanged);
            }
            catch (ASFlightPDFGenerationException ex)
            {
                var pdfSheetException =
                    new ASFlightDataControllerATCSheetException(ex);
                m_log.Warning("Exception during ATC PDF generation", ex);

                base.SendExceptionNotification(pdfSheetException);
            }
        }
        

        /// <summary>
        /// Once m_atcMarksAvailable is false, whether set here or in GetCombinedATCRemarks, this
        /// returns an empty list without calling the manager.
        /// </summary>
        public IEnumerable<IEATCRemarks> GetATCRemarks(EFlightSpecification flightSpec)
        {
            try
            {
                if (m_atcMarksAvailable)
                {
                    return base.ATCRemarksManager.GetATCRemarks(flightSpec);
                }
                return new List<IEATCRemarks>();
            }
            catch (Exception ex)
            {
                m_log.Warning("Exception while loading ATC remarks", ex);

                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, ErrorStrings.WARN_ERROR_LOADING_ATC_REMARKS, this.FlightSpec?.UniqueId);
                m_atcMarksAvailable = false;

                return new List<IEATCRemarks>();
            }
        }

        /// <summary>
        /// Same pattern as GetATCRemarks, using its own m_EnRouteAlternatesAvailable flag and
        /// warning text.
        /// </summary>
        public IEnumerable<IEEnRouteAlternateProposal> GetEnRouteAlternates(EFlightSpecification flightSpec)
        {
            try
            {
                if (m_EnRouteAlternatesAvailable)
                {
                    return base.EnRouteAlternateManager.GetEnRouteAlternateAirports(flightSpec);
                }
                return new List<IEEnRouteAlternateProposal>();
            }
            catch (Exception ex)
            {
                m_log.Warning("Exception while loading EnRoute Alternates", ex);

                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, ErrorStrings.WARN_ERROR_LOADING_ENROUTEALTERNATES, this.FlightSpec?.UniqueId);
                m_EnRouteAlternatesAvailable = false;

                return new List<IEEnRouteAlternateProposal>();
            }
        }
        #endregion

        /// <summary>
        /// Returns null when RAIM settings are switched off or the lookup fails. A failure is only
        /// logged, with no user message, and it disables later lookups.
        /// </summary>
        public IEAircraftRaimSettings GetAircraftRaimSettings()
        {
            try
            {
                if (m_raimSettingsAvailable)
                {
                    return this.RaimSettingsManager.GetRaimSettings(this.FlightSpec);
                }
                return null;
            }
            catch (Exception ex)
            {
                m_log.Warning("Exception while loading Aircraft RaimPrediction settings", ex);
                m_raimSettingsAvailable = false;

                return null;
            }
        }

        /// <summary>
        /// False without a flight log. Otherwise it depends on RAIM settings being found, so every
        /// read calls GetAircraftRaimSettings again.
        /// </summary>
        public bool RaimCalculationEnabled
        {
            get
            {
                if (FlightLog == null)
                {
                    return false;
                }
                return this.GetAircraftRaimSettings() != null;
            }
        }

        #region SIDSTAR Availability

        /// <summary>
        /// Loads the availabilities, then resolves their point ids using the departure time and
        /// both airports. A failure in either step warns the user, turns the lookup off and returns
        /// an empty list.
        /// </summary>
        public IEnumerable<IESIDSTARAvailability> GetSIDSTARAvailability(EFlightSpecification flightSpec)
        {
            try
            {
                if (m_SIDSTARAvailabilityAvailable)
                {
                    var manager = SIDSTARAvailabilityManager;
                    var availabilities = manager.GetSIDSTARAvailability(flightSpec);
                    availabilities = manager.ResolveAvailabilitiesWithPointIds(availabilities, flightSpec.DepartureTime, flightSpec.DepartureAirport, flightSpec.DestinationAirport);
                    return availabilities;
                }

                return new List<IESIDSTARAvailability>();
            }
            catch (Exception ex)
            {
                m_log.Warning("Exception while loading SID/STAR Availability", ex);

                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, ErrorStrings.WARN_ERROR_LOADING_SIDSTAR_AVAILABILITY, this.FlightSpec?.UniqueId);
                m_SIDSTARAvailabilityAvailable = false;

                return new List<IESIDSTARAvailability>();
            }
        }
        #endregion

        #endregion
    }
}
