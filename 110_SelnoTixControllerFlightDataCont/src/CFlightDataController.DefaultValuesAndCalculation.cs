/*
 * Fills a flight specification with default values and drives its calculation. PerformCalculation
 * prepares next-leg data and stops on a navigation validation error; otherwise it runs the flight
 * log calculation. ApplyDefaultValues runs one ordered pass inside an operation transaction,
 * covering fuel policy, remarks, aircraft configuration, company route, alternates, taxi fuel,
 * adequate airports and cruise profiles, and it reports failures through CInfoErrorController and
 * the logger instead of throwing. One-shot flags and user-override flags held by the controller
 * decide which defaults a later pass may still change. MergeAFTNAddresses reconciles filing
 * addresses, WaitForCalculationResult blocks until CalculationEnded fires or a configured timeout
 * passes, and ProcessMainlogData fills placeholders in the main log text.
 */
using ASInterfaces.UserInterfaces;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;

using SelnoTix.Controller.DataController;
using SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASErrorHandling;
using CErrorController;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Utility.WelnoRex;

namespace SelnoTix.Controller.FlightDataController
{
    public partial class CFlightDataController : CThreadedDataController, IObserver, IFlightDataController
    {
        public event EventHandler FlightLogChanged;
        public event EventHandler ShowRouteOnMapChanged;

        public Boolean IsPerformingCalculation { get; set; }

        public void PerformCalculation()
        {
            // The next-leg list is built only when a specification exists and has no next-leg data
            // yet, because either NextLegSpecification or its NextLegData is null; existing
            // next-leg data is left untouched.
            if (FlightSpec != null && (FlightSpec.NextLegSpecification == null || (FlightSpec.NextLegSpecification != null && FlightSpec.NextLegSpecification.NextLegData == null)))
            {
                this.BuildFLTNextLegList();
            }

            // A non-empty string from route validation means the selected routes are invalid,
            // while null or empty means they passed.
            String errorMessage = this.NavValidateSelectedRoutes();

            if (!string.IsNullOrEmpty(errorMessage))
            {
                string msg = String.Format(ErrorStrings.FATAL_ERROR_NAV_INVALID_FLIGHT, errorMessage);
                m_log.FatalErrorFormat(msg);
                // The handle returned by SendMessage is kept in a field, and the method returns
                // before CalculateFlightLog, so an invalid route never reaches the flight log
                // calculation.
                m_LastWarningMessageNavValidSelectedRoutes = CInfoErrorController.Instance.SendMessage(
                    CInfoErrorController.ErrorLevel.Error, msg, FlightSpec?.UniqueId);
                return;
            }

            // Even with valid routes, the flight log is calculated only while
            // DisableMainCalulation is false.
            if(!DisableMainCalulation)
            {
                this.CalculateFlightLog();
            }
        }

        private void LogInfoApplyDefaultValues(string message)
        {
        }

        public void ApplyDefaultValues()
        {
            // Every default is applied inside one transaction. Commit at the end is reached only
            // when no exception escapes the steps in between; most steps catch and report their
            // own errors.
            using (ASAutoOperationTransaction transaction = new ASAutoOperationTransaction(this, "Applying Default Values"))
            {
                LogInfoApplyDefaultValues("dataFillerEngine");
                // One completion engine is created per pass and used twice: here for selectable
                // airports, and further down for cruise profiles.
                FlightDataCompletionEngine dataFillerEngine = new FlightDataCompletionEngine(this.FlightSpec.User);

                // The default fuel policy is skipped once the user has overridden it, so a manual
                // choice survives later passes.
                if (!HasUserOverridenFuelPolicy)
                {
                    LogInfoApplyDefaultValues("setDefaultFuelPolicy");
                    setDefaultFuelPolicy();
                }

                LogInfoApplyDefaultValues("GetCombinedATCRemarks");
                // The ATC item 18 remarks are rebuilt on every pass from the current
                // specification.
                FlightSpec.ATCOtherInfoItem18 = GetCombinedATCRemarks(FlightSpec);

                // EET is switched on in the remarks only when the user setting asks for it and the
                // user has not overridden it; nothing here switches it off.
                if(UserSettings.IncludeEETInRemarks)
                {
                    if(!HasUserOverridenEETInATCRemarks)
                    {
                        FlightSpec.IncludeEETInATCRemarks = true;
                    }
                }

                LogInfoApplyDefaultValues("UpdateFuelRules");
                UpdateFuelRules();

                LogInfoApplyDefaultValues("dataFillerEngine.GetAndFillData");
                // The error handler is attached only around the fill call, so data load errors
                // raised during it are shown as warnings and logged.
                dataFillerEngine.DataLoadError += DataFillerEngineOnDataLoadError;

                dataFillerEngine.GetAndFillData(FillerDataTypes.SelectableAirports, FlightSpec as IEFlightSpecification);

                dataFillerEngine.DataLoadError -= DataFillerEngineOnDataLoadError;

                // The default aircraft configuration is reassessed when the aircraft type changed
                // or the user has not overridden the default. The type-changed flag is cleared, so
                // a later pass needs a new change before it runs this block for that reason.
                if (HasUserChangedTypeOfAircraft || !HasUserOverridenDefaultAircraftConfiguration)
                {
                    LogInfoApplyDefaultValues("SelectedAircraftConfiguration");
                    HasUserChangedTypeOfAircraft = false;
                    
                    try
                    {

                        // The current cruise profile is captured before Recalculate so that it can
                        // be restored if the aircraft type turns out unchanged.
                        IEAircraftCruiseProfile initialCruiseProfile = (FlightSpec.AircraftState as EAircraftState).CurrentCruiseProfile;

                        // Recalculate returns null on success; any other value is an error text,
                        // handled in the else branch below.
                        String recalcualteReturningError = ASConfiguration.EApplication.UserInstance( User ).FlightDefaultAircraftConfigurationManager.Recalculate(FlightSpec);

                        if (recalcualteReturningError == null)
                        {
                            EAircraftType acType = this.AircraftType;
                            if (acType != null)
                            {
                                EAircraftStructureProfile acStructureProfile = this.SelectedAircraftConfiguration;

                                // With the same aircraft type, a previous configuration with a
                                // matching Id takes precedence over the freshly selected one. With
                                // a new type, the user's cruise profile choice is dropped so that
                                // the default profile applies.
                                if (!TypeOfAircraftChanged(this.Aircraft))
                                {
                                    //Set back the cruise profile otherwise it is set to default
                                    if(UserSelecedCruiseProfile)
                                    {
                                        (FlightSpec.AircraftState as EAircraftState).CurrentCruiseProfile = initialCruiseProfile;
                                    }

                                    // No need to reassess aircraft configurations again
                                    if(m_PreviousAircraftState != null)
                                    {
                                        EAircraftStructureProfile tempConfiguration = acType.ConfigurationList.FirstOrDefault(a => a.Id == m_PreviousAircraftState.CurrentConfiguration.Id);
                                        if(tempConfiguration != null)
                                        {
                                            acStructureProfile = tempConfiguration;
                                        }
                                    }
                                }
                                else
                                {
                                    UserSelecedCruiseProfile   = false;
                                }

                                // The configuration is assigned only when it differs. A null
                                // result means the default named in the configuration file is not
                                // available for this aircraft. Marking the default as overridden
                                // stops later passes from reassessing it unless the type changes.
                                if (SelectedAircraftConfiguration != acStructureProfile)
                                {
                                    if (acStructureProfile == null)
                                    {
                                        HasUserOverridenDefaultAircraftConfiguration = true;
                                            CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Info,
                                                "acconfig.csv defines a default aircraft configuration which is not available in this aircraft", FlightSpec?.UniqueId);
                                    }
                                    else
                                    {
                                        AircraftState.CurrentConfiguration = acStructureProfile;
                                    }
                                }
                            }
                    }
                    else
                        {
                            // A failure from Recalculate also marks the default as overridden, so
                            // later passes skip this block unless the aircraft type changes. The
                            // error text is shown as info and logged.
                            HasUserOverridenDefaultAircraftConfiguration = true;
                            CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Info, recalcualteReturningError, FlightSpec?.UniqueId);
                            m_log.Info(recalcualteReturningError);
                        }
                    }
                    catch (Exception ex)
                    {
                        // Any exception while loading configurations is reported as a warning and
                        // logged, and the remaining defaults are still applied.
                        CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning,
                            "Unknown error when loading standard aircraft configurations.", FlightSpec?.UniqueId);
                        m_log.CriticalError("Unknown error when loading standard aircraft configurations.", ex);
                    }
                }

                // Runway, route, alternate and one-shot feature defaults are applied only to
                // flights not yet uploaded to Crewbriefing. A single catch covers the whole block,
                // so a failure skips only the later steps inside this block.
                if (!FlightSpec.WasUploadedToCrewbriefing)
                {
                    try
                    {
                        UpdateRunwaySelections();

                        LogInfoApplyDefaultValues("Not WasUploadedToCrewbriefing");

                        // RouteToDestination acts as a one-time request for automatic route
                        // selection. It is cleared below after use, whether or not a route was
                        // found and whether or not the route repository was available.
                        if (!string.IsNullOrEmpty( FlightSpec.RouteToDestination ) )
                        {
                            if( RouteManager != null && RouteManager.GetCompanyRouteRepository( User ) != null  )
                            {
                                // A missing runway is passed on as an empty identifier rather than
                                // null.
                                string departureRunway      = FlightSpec.DepartureRunway == null       ? string.Empty : FlightSpec.DepartureRunway.Identifier;
                                string destinationRunway    = FlightSpec.DestinationRunway == null   ? string.Empty : FlightSpec.DestinationRunway.Identifier;
                                
                                IESIDSTARCalculationSpecification sidStarCalculationSpecification = FlightSpec.GetSidStarCalculationSpecification(departureRunway, destinationRunway);
                                Dictionary<string, List<string>> noUseSidEntries = FlightSpec.GetNoUseSids(FlightSpec.DepartureAirport);
                                Dictionary<string, List<string>> noUseStarEntries = FlightSpec.GetNoUseStars(FlightSpec.DestinationAirport);

                                // Feature switches from the user configuration set three options:
                                // whether approaches are connected to STARs, whether enroute
                                // transition approaches may be listed as STARs, and whether missed
                                // approaches are used for alternate routes.
                                SelnoTix.Business.Configuration.Model.FeaturesSettings features = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(User).Features;
                                sidStarCalculationSpecification.ShouldAlwaysConnectApproachesToStars = features.ShouldAlwaysConnectApproachesToStarsBool;
                                sidStarCalculationSpecification.ShouldAddApproachEnrouteTransitionsToSTARList = features.AllowUsingEnrouteTransitionApproachesInsteadOfSTARsBool;
                                sidStarCalculationSpecification.ShouldUseMissedApproachForAlternateRoutes = features.ShouldUseMissedApproachForAlternateRoutesBool;

                                EFlightRoute firstShortestRoute = GetShortestCompanyRoute(SpecificRouteType.PrimaryRoute
                                    , FlightSpec.RouteToDestination
                                    , RouteManager, FlightSpec
                                    , FlightSpec.DepartureAirport
                                    , FlightSpec.DestinationAirport
                                    , sidStarCalculationSpecification
                                    , noUseSidEntries
                                    , noUseStarEntries
                                    );

                                // With flight level optimisation enabled, the chosen route takes
                                // the specification's flight level.
                                if (firstShortestRoute != null && FlightSpec.FlightLevelOptimizationSpecification.EnableFlightlevelOptimization)
                                {
                                    firstShortestRoute.FlightLevel = FlightSpec.Flightlevel;
                                }

                                // The selected route is replaced and the change event is raised
                                // even when no route was found, so a null result also becomes the
                                // selection.
                                SelectedRoute = firstShortestRoute;
                                RaiseRouteChangedEvent(firstShortestRoute, SpecificRouteType.PrimaryRoute);

                                if (firstShortestRoute == null)
                                {
                                    string text = "Standard aircraft configuration - Error occurred while automatically adding a route";

                                    // The warning text depends on the request: "Y" ends the
                                    // message with "to destination - No route", while a value such
                                    // as ABC1 ends it with "<ABC1> to destination - Unknown".
                                    if (FlightSpec.RouteToDestination.Equals("Y"))
                                    {
                                        text += " to destination - No route";
                                    }
                                    else
                                    {
                                        text += " <" + FlightSpec.RouteToDestination + "> to destination - Unknown";
                                    }

                                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning,
                                    text, FlightSpec?.UniqueId);
                                    m_log.Warning(text);
                                }
                                else
                                {
                                    PerformanceReportLogger.Start(FlightSpec.Gufi, PerformanceActionType.AutomaticRouteSelection,
                                        String.Format("Select automatically route - '{0}'", firstShortestRoute.ATCRoute), "");
                                }
                            }

                            FlightSpec.RouteToDestination = null; // Should only get this the first time...
                        }

                        // Standard alternates are refreshed on every pass for flights that have
                        // not been uploaded.
                        UpdateAlternates();
                        
                        // Each of these defaults is taken from settings only on the first pass.
                        // Its flag then stays set, so later passes keep whatever value the
                        // specification holds.
                        if ( !hasALTN2AsInfoOnlyBeenSet )
                        {
                            FlightSpec.ShouldAlternate2BeUsedAsInfoOnly = UserSettings.ShouldAlternate2BeUsedAsInfoOnly;
                            hasALTN2AsInfoOnlyBeenSet = true;
                        }

                        if ( !hasDisableETOPS_E_ENT_E_EXTBeenSet )
                        {
                            FlightSpec.DisableETOPS_E_ENT_E_EXT = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(User).Features.DisableETOPS_EENT_EEXTBool;
                            hasDisableETOPS_E_ENT_E_EXTBeenSet = true;
                        }
                        if ( !hasDisableETPPointsBeenSet )
                        {
                            FlightSpec.DisableETPPoints = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(User).Features.DisableETPPointsBool;
                            hasDisableETPPointsBeenSet = true;
                        }
                        if ( !hasDisableFuelChecksBeenSet )
                        {
                            // An empty fuel check interval disables fuel checks; otherwise checks
                            // are enabled and the interval is copied, so a configured "60" gives
                            // DisableFuelChecks false and FuelCheckAtLeastEvery "60".
                            var fuelCheckInterval = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(User).Features.SelectedFuelCheck();
                            if(string.IsNullOrEmpty(fuelCheckInterval))
                            {
                                FlightSpec.DisableFuelChecks = true;
                            }
                            else
                            {
                                FlightSpec.DisableFuelChecks = false;
                                FlightSpec.FuelCheckAtLeastEvery = fuelCheckInterval;
                            }
                            hasDisableFuelChecksBeenSet = true;
                        }
                    }
                    catch (Exception updateAlternatesEx)
                    {
                        // The exception is shown as a warning and logged, and ApplyDefaultValues
                        // continues with fuel prices.
                        CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning,
                            "Unknown error when updating standard alternate airports. Standard alternate airports are not updated.", FlightSpec?.UniqueId);
                        m_log.CriticalError("Unknown error when updating standard alternate airports. Standard alternate airports are not updated.", updateAlternatesEx);
                    }
                }

                LogInfoApplyDefaultValues("FuelPriceManager.Recalculate");
                // Fuel prices are recalculated on every pass, including for uploaded flights.
                FuelPriceManager.Recalculate(this.FlightSpec as IEFlightSpecification);

                // The default taxi fuel needs an aircraft and a destination, and it is skipped
                // once the user has overridden it; failures are reported as warnings.
                if (!HasUserOverridenDefaultTaxiFuel &&
                    FlightSpec.Aircraft != null &&
                    FlightSpec.DestinationAirport != null)
                {
                    try
                    {
                        LogInfoApplyDefaultValues("UpdateTaxiFuel");
                        UpdateTaxiFuel();
                    }
                    catch (Exception exception)
                    {
                        CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning,
                            "An error occurred during calculation of taxi.", FlightSpec?.UniqueId);
                        m_log.CriticalError("An error occurred during calculation of taxi.", exception);
                    }
                }
                
                // With no adequate distance for the aircraft, all diversion airport lists are
                // cleared. FlightSpec.Aircraft may be null here.
                if(FlightSpec.AdequateDistance == null)
                {
                    // After the warning, the adequate, available, user-defined and driftdown
                    // airport lists are all set to null.
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning,
                        String.Format(ErrorStrings.NoAdequateAirportDistanceOrTimeSetForAircraft, FlightSpec.Aircraft?.Name), FlightSpec?.UniqueId);
                    FlightSpec.AdequateAirportList = null;
                    FlightSpec.AvailableAdequateAirportList = null;
                    FlightSpec.UserDefinedAdequateAirportList = null;
                    FlightSpec.DriftdownAirportList = null;
                }
                else
                {
                    EFlightRoute route = FlightSpec.FlightRoute;

                    // Without a route, the available, user-defined and driftdown lists are cleared
                    // but AdequateAirportList is kept, unlike in the missing-distance case above.
                    if (route != null)
                    {
                        try
                        {
                            LogInfoApplyDefaultValues("GetAvailableAdequateAirports");
                            // Available adequate airports are searched along the current route; on
                            // error the previous list is left as it was and a warning is shown.
                            FlightSpec.AvailableAdequateAirportList = MAdequateAirportManager.GetManagerInstance( User ).GetAvailableAdequateAirports(route, FlightSpec);
                        }
                        catch (Exception exception)
                        {
                            m_log.CriticalError("Error when finding adequate airports: " + Environment.NewLine + exception.ToString(), exception);
                            CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning,
                                "Error when finding adequate airports. Adequate airports are not loaded.", FlightSpec?.UniqueId);
                        }
                    }
                    else
                    {
                        //Does not make sense to find diversion airports since we do not know the route
                        FlightSpec.AvailableAdequateAirportList = null;
                        FlightSpec.UserDefinedAdequateAirportList = null;
                        FlightSpec.DriftdownAirportList = null;
                    }


                }


                // Cruise profiles are filled with defaults only while the user has not chosen one,
                // using the same attach and detach pattern for load errors.
                if (!UserSelecedCruiseProfile)
                {
                    LogInfoApplyDefaultValues("dataFillerEngine.GetAndFillData");
                    dataFillerEngine.DataLoadError += DataFillerEngineOnDataLoadError;
                    dataFillerEngine.GetAndFillData(FillerDataTypes.CruiseProfiles, FlightSpec as IEFlightSpecification);
                    dataFillerEngine.DataLoadError -= DataFillerEngineOnDataLoadError;
                }

                // ERA alternates are updated only for flights that have not been uploaded.
                if (!FlightSpec.WasUploadedToCrewbriefing)
                {
                    LogInfoApplyDefaultValues("UpdateERAALT");
                    UpdateERAALT(false);
                }
                LogInfoApplyDefaultValues("UpdateFuelStatistics");
                UpdateFuelStatistics();
                LogInfoApplyDefaultValues("UpdateMelSpecification");
                UpdateMelSpecification();

                LogInfoApplyDefaultValues("UpdateFlightLevel");
                UpdateFlightlevel(false);

                LogInfoApplyDefaultValues("UpdatePax");
                UpdatePax(false);

                // MEL warnings are sent after the flight level and passenger updates have run.
                SelnoTix.Controller.FlightDataController.MinimumEquipmentList.MinimumEquipmentListHandler.SendWarnings(FlightSpec);

                LogInfoApplyDefaultValues("UpdateTypeOfFlight");
                this.UpdateTypeOfFlight();

                LogInfoApplyDefaultValues("SetFlightATC18NotValidWarning");
                SetFlightATC18NotValidWarning();
                LogInfoApplyDefaultValues("CheckNAVValidity");
                CheckNAVValidity();
                LogInfoApplyDefaultValues("UpdateAptData");
                UpdateAptData();
                // Commit marks the whole pass as complete.
                transaction.Commit();
            }
        }

        /// <summary>
        /// Update automatic runway selection (or most probable runway selection with runway close to route configurations)
        /// </summary>
        private void UpdateRunwaySelections()
        {
            // Runway selection runs only when the user's license includes the RunwayToRunway
            // module. A missing license or module list skips it silently, and any exception is
            // shown as a warning and logged instead of being rethrown.
            try
            {
                IUserLicense license = ASConfiguration.EApplication.GenericInstance.GetUserLicenseManager().GetUserLicense(User, true);
                if (license != null && license.LicensedModules != null && license.LicensedModules.RunwayToRunway)
                {
                    RunwaySelectionManager.Recalculate(this.FlightSpec as IEFlightSpecification);
                }
            }
            catch (Exception exception)
            {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning,
                    "An error occurred during Runway Selection. For troubleshooting details, please refer to the system log file.", FlightSpec?.UniqueId);
                m_log.CriticalError("An Error occurred during automatc Runway Selection.", exception);
            }
        }

        public void UpdateAdditionalSidStarDistances()
        {
            try
            {
                // Exceptions from recalculating procedure distances are caught, shown as a warning
                // and logged, so callers never see them.
                AdditionalProcedureDistancesManager.Recalculate(this.FlightSpec as IEFlightSpecification);
            }
            catch (Exception exception)
            {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning,
                    "An error occurred during update of additional procedure distances. For troubleshooting details, please refer to the system log file.", FlightSpec?.UniqueId);
                m_log.CriticalError("An Error occurred during update of additional procedure distances.", exception);
            }
        }

        private void DataFillerEngineOnDataLoadError(object sender, FillingErrorEventArgs args)
        {
            // Each filling error message goes both to the user as a warning and to the log.
            CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, args.Message, FlightSpec?.UniqueId);
            m_log.CriticalError(args.Message);
        }

        /// <summary>
        /// Merge input FlightLog AFTN and the existing FlightSpecification
        /// </summary>
        /// <param name="flightLog"></param>
        public void MergeAFTNAddresses(EFlightLog flightLog)
        {
            // A null flight log, or one whose parent is not an EFlightSpecification, leaves
            // everything unchanged.
            if(flightLog == null)
            {
                return;
            }

            if(!(flightLog.Parrent is EFlightSpecification fs))
            {
                return;  
            }

            // Without a user-edited list, the flight log's addresses are taken as they are.
            if(fs.UserSpecifiedAFTNAdresses == null)
            {
                fs.UserSpecifiedAFTNAdresses = flightLog.AFTNAddresses;
                return;
            }

            // The user-edited entries are collected before the list is replaced, because the
            // assignment below would otherwise lose them.
            var userAFTN = fs.UserSpecifiedAFTNAdresses.AllItems.OfType<EAFTNAddress>().ToList();
            
            //Add new FlightLog AFTN address to the user edited list
            var missingInEdited = userAFTN.Where(ua => flightLog.AFTNAddresses.All(a => a.Code != ua.Code)).ToList();

            //Remove not filed AFTN address (this should only be disabled addressee)
            var removeList      = userAFTN.Where(ua => !ua.ShouldFileTo && flightLog.AFTNAddresses.Any(a => a.Code == ua.Code)) .ToList();

            // The result is the flight log's addresses, plus user entries whose Code the flight
            // log lacks, with ShouldFileTo cleared for codes the user had disabled. For example, a
            // user list of A, B (disabled) and C merged with a flight log list of A, B and D gives
            // A, B (disabled), D and C.
            fs.UserSpecifiedAFTNAdresses = flightLog.AFTNAddresses;

            foreach (EAFTNAddress aftnAddress in missingInEdited)
            {
                fs.UserSpecifiedAFTNAdresses.Add(aftnAddress);
            }

            foreach (EAFTNAddress aftnAddress in removeList)
            {
                // Entries are matched by Code in the new list, and only EAFTNAddress items can
                // have ShouldFileTo cleared.
                var toBeRemored = fs.UserSpecifiedAFTNAdresses.AllItems.FirstOrDefault(a => a.Code == aftnAddress.Code);

                if (toBeRemored != null && toBeRemored as EAFTNAddress != null)
                    (toBeRemored as EAFTNAddress).ShouldFileTo = false;
            }
        }

        /// <summary>
        /// Wait for calculation result. Calculation result ready signaled by changed flight log entity.
        /// Call function with blocking.
        /// </summary>
        /// <returns>False if calculation timed out.</returns>
        public Boolean WaitForCalculationResult()
        {
            // The timeout comes from the user's feature configuration, in seconds. A value of 0 or
            // less ends the wait without polling.
            Int32 timeLimitSeconds = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(this.User).Features.PPSConsoleTimeoutSecondsVer2;

            Boolean flightLogHasChanged = false;

            // The handler is removed once waiting ends. A
            // CalculationEnded raised before this line is missed.
            void OnCalculationEnded(object o, EventArgs e) { flightLogHasChanged = true; }
            this.CalculationEnded += OnCalculationEnded;

            DateTime startTime = DateTime.Now;

            // The loop polls every 100 ms, so a 30 second limit gives at most about 300 checks,
            // and a result may arrive up to 100 ms before it is noticed.
            while (!flightLogHasChanged && (DateTime.Now - startTime).TotalSeconds < timeLimitSeconds)
            {
                Thread.Sleep(100);
            }

            this.CalculationEnded -= OnCalculationEnded;

            // The result is true only if CalculationEnded fired while the handler was attached.
            return flightLogHasChanged;
        }


        public void ProcessMainlogData( IEFlightLogFileContent mainlogContent )
        {
            // The FMS upload flag text mirrors ShouldUploadFMS.
            String fmsuFlag     = String.Empty;

            if (FlightSpec.ShouldUploadFMS)
            {
                fmsuFlag = "FMSUPLOAD;1";
            }
            else
            {
                fmsuFlag = "FMSUPLOAD;0";
            }

            // Placeholders for the ATC type of flight, the item 18 remarks and the takeoff mass
            // are replaced with the current specification values.
            string reportContext = mainlogContent.MainlogFileContent;

            reportContext = reportContext.Replace( "%PPS_ATC_TYPE_PLACEHOLDER%", FlightSpec.ATCTypeOfFlight.ShortDescription );
            reportContext = reportContext.Replace( "%PPS_RMK18_PLACEHOLDER%", FlightSpec.ATCItem18.ToString() );
            reportContext = reportContext.Replace( "%TOW_PLACEHOLDER%", FlightSpec.ATCItem18AircraftTakeoffMass );
 			// Both flag forms are replaced with the chosen flag, so whichever one the content
 			// holds ends up matching the current setting. With ShouldUploadFMS false,
 			// "FMSUPLOAD;1" becomes "FMSUPLOAD;0", and the first replace leaves an existing
 			// "FMSUPLOAD;0" as it is.
 			reportContext = reportContext.Replace( "FMSUPLOAD;0", fmsuFlag );
            reportContext = reportContext.Replace( "FMSUPLOAD;1", fmsuFlag );

            mainlogContent.MainlogFileContent = reportContext;
        }
    }
}
