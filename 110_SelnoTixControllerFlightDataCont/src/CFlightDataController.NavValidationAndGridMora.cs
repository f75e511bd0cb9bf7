/*
 * Checks the ATC route texts of the destination route, the two alternate routes and the DALT route
 * against navigation data. It caches each checked text with a failure label, and joins the labels
 * into one message. GetSelectedRoutesNavValideState reads the same label fields, and the Set and
 * Clear methods overwrite them from outside. The file also manages critical notifications for FMS
 * settings, calculation exceptions and invalid calculation input. Each id returned by SendMessage
 * is stored so the old notification is removed before a new one is sent. It also runs the GridMora
 * check, choosing the flight rules object, and declares the controller's static events.
 */
using SelnoTix.Business.Logic.Aviation.Route;
using SelnoTix.Configuration;
using SelnoTix.Domain.ASEnrouteTerrainAnalysis;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.Mediator.GridMora;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces;
using SelnoTix.Domain.ASFlight.Ressources;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASNAV;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Route_entities;
using SelnoTix.Domain.ASUploadScheduleFlight;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.WelnoRex;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using CErrorController;
using ConfigurationUtilities;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using Error = SelnoTix.Utility.ASErrorHandling.ASError;
using Logger = SelnoTix.Utility.ASErrorHandling.ASLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightSpecificationErrorHandling;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.Aircraft;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Controller.DataController;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.Domain.Airport;
using ErrorTexts = SelnoTix.Domain.ASFlight.FlightSpecificationErrorHandling.FlightSpecificationErrorTexts;

namespace SelnoTix.Controller.FlightDataController
{
    /// <summary>
    /// Calculation controller is responsible for interacting between calculation results and the gui.
    /// </summary>
    public partial class CFlightDataController : CThreadedDataController, IObserver, INotifyPropertyTransactionEnabledObject, ITransactionEnabledObject, INotifyPropertyChanged, IFlightDataController
    {
        /// <summary>
        /// let user select routes based on Nav validation and null the nav validation values.
        /// </summary>
        private string NavValidateSelectedRoutes()
        {
            // Stays empty when no route failed, so an empty return means every present, non-DCT
            // route passed.
            var navValidationMessage = string.Empty;

            // Withdraws the notification whose id is held here and resets the id to Guid.Empty, so
            // a later call does not try to remove it again; this method itself never stores a new
            // id.
            if (m_LastWarningMessageNavValidSelectedRoutes != Guid.Empty)
            {
                CInfoErrorController.Instance.RemoveNotification(m_LastWarningMessageNavValidSelectedRoutes);
                m_LastWarningMessageNavValidSelectedRoutes = Guid.Empty;
            }

            #region Destination route Nav Validation

            // A route only counts as present when the route object exists and its ATC route text
            // is non-empty; otherwise the else branch forgets both the cached text and its result.
            if (FlightSpec.FlightRoute != null && !string.IsNullOrEmpty(FlightSpec.FlightRoute.ATCRoute))
            {
                // Revalidation happens only when the text differs from the last one checked; an
                // unchanged route keeps its earlier result without calling NavValidateRoute again,
                // e.g. a route that failed stays "Normal" on the next call.
                if (m_Selected_DestinationATCRoute == null || m_Selected_DestinationATCRoute.Equals(FlightSpec.FlightRoute.ATCRoute) == false)
                {
                    // The old result is cleared before the new text is checked, so a failure of
                    // the previous text cannot carry over to the new one.
                    m_Selected_DestinationATCRouteResult = null;
                    m_Selected_DestinationATCRoute = FlightSpec.FlightRoute.ATCRoute;

                    // A route equal to EFlightRoute.DCTString is not checked and its result stays
                    // null, so it counts as valid.
                    if (FlightSpec.FlightRoute.ATCRoute.Equals(EFlightRoute.DCTString) == false)
                    {
                        // The flight level is passed as an invariant-culture string so the text
                        // does not depend on the machine's number format.
                        var isValid = NavValidateRoute(SpecificRouteType.Normal, m_Selected_DestinationATCRoute, FlightSpec.Flightlevel.ToString(CultureInfo.InvariantCulture));

                        if (!isValid)
                        {
                            // The label for the destination route is the enum name, which is the
                            // same text SetSpecificRouteNavValidationState writes for this route.
                            m_Selected_DestinationATCRouteResult = SpecificRouteType.Normal.ToString();
                        }
                    }
                }
            }
            else
            {
                // Clearing the cached text means the next non-empty route is always validated,
                // even if it matches a text seen before.
                m_Selected_DestinationATCRouteResult = null;
                m_Selected_DestinationATCRoute = null;
            }

            #endregion Destination route Nav Validation

            #region Alternate1 route Nav Validation

            // Same caching pattern as the destination block, but it uses FlightlevelAlt1 and
            // writes the fixed label "ALTN1" on failure.
            if (FlightSpec.ALT1Route != null && !string.IsNullOrEmpty(FlightSpec.ALT1Route.ATCRoute))
            {
                if (m_Selected_Alt1ATCRoute == null || m_Selected_Alt1ATCRoute.Equals(FlightSpec.ALT1Route.ATCRoute) == false)
                {
                    m_Selected_Alt1ATCRouteResult = null;
                    m_Selected_Alt1ATCRoute = FlightSpec.ALT1Route.ATCRoute;

                    if (FlightSpec.ALT1Route.ATCRoute.Equals(EFlightRoute.DCTString) == false)
                    {
                        var isValid = NavValidateRoute(SpecificRouteType.Alt1, m_Selected_Alt1ATCRoute, FlightSpec.FlightlevelAlt1.ToString(CultureInfo.InvariantCulture));

                        if (!isValid)
                        {
                            m_Selected_Alt1ATCRouteResult = "ALTN1";
                        }
                    }
                }
            }
            else
            {
                m_Selected_Alt1ATCRouteResult = null;
                m_Selected_Alt1ATCRoute = null;
            }

            #endregion Alternate1 route Nav Validation

            #region Alternate2 route Nav Validation

            // Same pattern for the second alternate, using FlightlevelAlt2 and the label "ALTN2".
            if (FlightSpec.ALT2Route != null && !string.IsNullOrEmpty(FlightSpec.ALT2Route.ATCRoute))
            {
                if (m_Selected_Alt2ATCRoute == null || m_Selected_Alt2ATCRoute.Equals(FlightSpec.ALT2Route.ATCRoute) == false)
                {
                    m_Selected_Alt2ATCRouteResult = null;
                    m_Selected_Alt2ATCRoute = FlightSpec.ALT2Route.ATCRoute;

                    if (FlightSpec.ALT2Route.ATCRoute.Equals(EFlightRoute.DCTString) == false)
                    {
                        var isValid = NavValidateRoute(SpecificRouteType.Alt2, m_Selected_Alt2ATCRoute, FlightSpec.FlightlevelAlt2.ToString(CultureInfo.InvariantCulture));

                        if (!isValid)
                        {
                            m_Selected_Alt2ATCRouteResult = "ALTN2";
                        }
                    }
                }
            }
            else
            {
                m_Selected_Alt2ATCRouteResult = null;
                m_Selected_Alt2ATCRoute = null;
            }

            #endregion Alternate2 route Nav Validation

            #region Daltandrafts route Nav Validation

            // Same pattern for the DALT route, using FlightlevelDAlt and the label "T/O ALTN".
            if (FlightSpec.DALTRoute != null && !string.IsNullOrEmpty(FlightSpec.DALTRoute.ATCRoute))
            {
                if (m_Selected_DaltATCRoute == null || m_Selected_DaltATCRoute.Equals(FlightSpec.DALTRoute.ATCRoute) == false)
                {
                    m_Selected_DaltATCRouteResult = null;
                    m_Selected_DaltATCRoute = FlightSpec.DALTRoute.ATCRoute;

                    if (FlightSpec.DALTRoute.ATCRoute.Equals(EFlightRoute.DCTString) == false)
                    {
                        var isValid = NavValidateRoute(SpecificRouteType.Dalternate, m_Selected_DaltATCRoute, FlightSpec.FlightlevelDAlt.ToString(CultureInfo.InvariantCulture));

                        if (!isValid)
                        {
                            m_Selected_DaltATCRouteResult = "T/O ALTN";
                        }
                    }
                }
            }
            else
            {
                m_Selected_DaltATCRouteResult = null;
                m_Selected_DaltATCRoute = null;
            }

            #endregion Daltandrafts route Nav Validation

            // Labels are appended in a fixed order (destination, ALTN1, ALTN2, T/O ALTN) with ", "
            // only between them. For example, failing destination and second alternate routes give
            // "Normal, ALTN2".
            if (!string.IsNullOrEmpty(m_Selected_DestinationATCRouteResult))
            {
                navValidationMessage = m_Selected_DestinationATCRouteResult;
            }

            if (!string.IsNullOrEmpty(m_Selected_Alt1ATCRouteResult))
            {
                navValidationMessage = $"{navValidationMessage}{(string.IsNullOrEmpty(navValidationMessage) ? "" : ", ")}{m_Selected_Alt1ATCRouteResult}";
            }

            if (!string.IsNullOrEmpty(m_Selected_Alt2ATCRouteResult))
            {
                navValidationMessage = $"{navValidationMessage}{(string.IsNullOrEmpty(navValidationMessage) ? "" : ", ")}{m_Selected_Alt2ATCRouteResult}";
            }

            if (!string.IsNullOrEmpty(m_Selected_DaltATCRouteResult))
            {
                navValidationMessage = $"{navValidationMessage}{(string.IsNullOrEmpty(navValidationMessage) ? "" : ", ")}{m_Selected_DaltATCRouteResult}";
            }

            return navValidationMessage;
        }

        /// <summary>
        /// Validates the ATC route of the given route type against the navigation data.
        /// </summary>
        private bool NavValidateRoute(SpecificRouteType specificRouteType, string atcRoute, string flightLevel)
        {
            // Starts as false, so an exception or a null validator result both count as a failed
            // validation.
            var validationResultStatus = false;

            try
            {
                // Departure and destination airports are resolved for the given route type. If
                // either lookup yields null, reading Identifier throws, and the catch below turns
                // that into false.
                var fromIcao = FlightRouteExtensionMethods.DepartureAirport(FlightSpec, specificRouteType).Identifier;
                var toIcao = FlightRouteExtensionMethods.DestinationAirport(FlightSpec, specificRouteType).Identifier;

                // The departure time and user are given both to the constructor and to
                // ValidateRoute, together with the flight level string, both airport identifiers
                // and the ATC route text.
                var routeValidation = new RouteValidator(FlightSpec.DepartureTime, FlightSpec.User)
                                            .ValidateRoute(FlightSpec.DepartureTime, FlightSpec.User, flightLevel,
                                                           fromIcao, toIcao, atcRoute, true);

                // A null validation result is treated as invalid rather than as a pass.
                validationResultStatus = routeValidation?.IsValid ?? false;
            }
            catch (Exception E)
            {
                // The exception is logged and swallowed, so callers only ever see a bool and never
                // an exception from this method.
                m_log.CriticalError("Route Nav validation error", E);
            }

            return validationResultStatus;
        }

        /// <summary>
        /// Indicates whether all navigaton validations are successful
        /// in case at least one of it failed the calculation should not be initiated
        /// </summary>
        public bool GetSelectedRoutesNavValideState
        {
            get
            {
                // True only when all four result fields are null or empty. A route cleared with
                // ClearSpecificRouteNavValidationState (string.Empty) therefore counts as valid,
                // just as an unchecked one (null) does.
                bool isRoutesValid = false;

                if (string.IsNullOrEmpty(m_Selected_DestinationATCRouteResult) && string.IsNullOrEmpty(m_Selected_Alt1ATCRouteResult) && string.IsNullOrEmpty(m_Selected_Alt2ATCRouteResult) && string.IsNullOrEmpty(m_Selected_DaltATCRouteResult))
                {
                    isRoutesValid = true;
                }

                return isRoutesValid;
            }
        }

        /// <summary>
        /// Marks one route as failed by writing the enum name into its result field, so
        /// GetSelectedRoutesNavValideState becomes false. The cached route text is untouched, so an
        /// unchanged route keeps this mark through later NavValidateSelectedRoutes calls. For the
        /// alternates the written text ("Alt1", "Alt2", "Dalternate") differs from the labels
        /// NavValidateSelectedRoutes uses. Values outside the four cases are ignored.
        /// </summary>
        public void SetSpecificRouteNavValidationState(SpecificRouteType specificRouteType)
        {
            switch (specificRouteType)
            {
                case SpecificRouteType.Normal:
                    {
                        m_Selected_DestinationATCRouteResult = specificRouteType.ToString();

                        break;
                    }

                case SpecificRouteType.Alt1:
                    {
                        m_Selected_Alt1ATCRouteResult = specificRouteType.ToString();

                        break;
                    }

                case SpecificRouteType.Alt2:
                    {
                        m_Selected_Alt2ATCRouteResult = specificRouteType.ToString();

                        break;
                    }

                case SpecificRouteType.Dalternate:
                    {
                        m_Selected_DaltATCRouteResult = specificRouteType.ToString();

                        break;
                    }
            }
        }

        /// <summary>
        /// Sets the route's result to string.Empty, which both the validity property and the
        /// combined message treat as passed. The cached route text stays, so the same text is not
        /// revalidated until it changes.
        /// </summary>
        public void ClearSpecificRouteNavValidationState(SpecificRouteType specificRouteType)
        {
            switch (specificRouteType)
            {
                case SpecificRouteType.Normal:
                    {
                        m_Selected_DestinationATCRouteResult = string.Empty;

                        break;
                    }

                case SpecificRouteType.Alt1:
                    {
                        m_Selected_Alt1ATCRouteResult = string.Empty;

                        break;
                    }

                case SpecificRouteType.Alt2:
                    {
                        m_Selected_Alt2ATCRouteResult = string.Empty;

                        break;
                    }

                case SpecificRouteType.Dalternate:
                    {
                        m_Selected_DaltATCRouteResult = string.Empty;

                        break;
                    }
            }
        }

        /// <summary>
        /// Each of these four flags reads the user's configuration on every access; nothing is
        /// cached in the controller.
        /// </summary>
        public bool IsFuelAndSpeedBiasVisible => ConfigurationHelper.GetConfiguration(User).Features.FuelAndSpeedBiasVisibleBool;

        public bool IsFuelAndSpeedBiasEditable => ConfigurationHelper.GetConfiguration(User).Features.FuelAndSpeedBiasEditableBool;

        public bool IsDryOperatingMassUserSpecifiedVisible => ConfigurationHelper.GetConfiguration(User).Features.IsDryOperatingMassVisibleBool;

        public bool IsDryOperationMassEditable => ConfigurationHelper.GetConfiguration(User).Features.IsDryOperatingMassEditableBool;

        /// <summary>
        /// The setter notifies and raises the map event on every assignment, even when the value
        /// does not change.
        /// </summary>
        public bool ShouldDrawSelectedRoute
        {
            get
            {
                return m_ShouldDrawSelectedRoute;
            }
            set
            {
                // The field is stored first, so handlers of the property change and map event read
                // the new value.
                m_ShouldDrawSelectedRoute = value;
                NotifyPropertyChanged(nameof(ShouldDrawSelectedRoute));
                RaiseShowRouteOnMapChangedEvent();
            }
        }

        /// <summary>
        /// DraftRoutes is a plain auto-property with no change notification.
        /// </summary>
        public List<DraftRoute> DraftRoutes { get; set; }

        /// <summary>
        /// If FMS is not valid and specific message does not exist, then send message. If FMS is valid and specific message exists then remove the message.
        /// </summary>
        private bool SetFlightFMSNotValidWarning()
        {
            // Returns true when a warning was sent, meaning the FMS settings failed validation,
            // and false when they passed.
            var isValid = false;
            // Any earlier FMS warning is removed first, so at most one such notification is held
            // at a time.
            ResetFlightFMSNotValidWarning();

            if (!IsFlightFMSValid())
            {
                isValid = true;

                // The returned id is kept so ResetFlightFMSNotValidWarning can withdraw exactly
                // this notification.
                m_LastMessageFlightFMSNotValidGuid = CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Critical, ErrorTexts.ErrorFMSProviders, FlightSpec?.UniqueId);
            }

            return isValid;
        }

        /// <summary>
        /// If specific FMS warning exists then remove it, regardless of flight FMS valid result.
        /// </summary>
        private void ResetFlightFMSNotValidWarning()
        {
            // Does nothing when no id is stored; otherwise it removes the notification and resets
            // the id so it is not removed twice.
            if (m_LastMessageFlightFMSNotValidGuid != Guid.Empty)
            {
                CInfoErrorController.Instance.RemoveNotification(m_LastMessageFlightFMSNotValidGuid);
                m_LastMessageFlightFMSNotValidGuid = Guid.Empty;
            }
        }

        public bool IsFlightFMSValid()
        {
            // Validation runs on every call and writes its result into
            // FlightSpec.IsFMSProviderValid as a side effect before returning it.
            FlightSpec.IsFMSProviderValid = FMSProvider.FMSProviderHandler.ValidateFMSProviderSettings(FlightSpec, UserSettings);

            return FlightSpec.IsFMSProviderValid;
        }

        /// <summary>
        /// Holds the calculator from the last run; ShouldCalculateGridMora consults it to decide
        /// whether a new run is needed.
        /// </summary>
        private MGridMoraCalculator GridMoraCalculator { get; set; }

        /// <summary>
        /// When the feature is on, the order is: start timing, raise started, maybe calculate,
        /// clear the awaiting flag, raise ended, stop timing, then warn. When the feature is off,
        /// only the awaiting flag is cleared, and no events are raised.
        /// </summary>
        private void CalculateGridMora()
        {
            if (ConfigurationHelper.GetConfiguration(User).Features.PerformGridMoraCheckBool)
            {
                PerformanceReportLogger.Start(FlightSpec.Gufi, PerformanceActionType.GridMoraCheck, "Perform a GridMore calculation of flight", "");

                RaiseGridMoraCalculationStarted();

                // The first run always calculates because no calculator exists yet; later runs ask
                // the previous calculator whether the flight spec and log require a new one.
                if (ShouldCalculateGridMora(FlightSpec, FlightLog))
                {
                    // A fresh calculator replaces the previous one, so the next decision is based
                    // on this run's inputs.
                    GridMoraCalculator = new MGridMoraCalculator(FlightSpec, FlightLog, GridMoraDataProvider);
                    GridMoraCalculator.Calculate();
                }

                // The flag is cleared before the ended event, so handlers already see the
                // calculation as no longer pending, including when the calculation was skipped.
                IsAwaitingGridMoraCalculation = false;

                RaiseGridMoraCalculationEnded();

                PerformanceReportLogger.Stop(FlightSpec.Gufi, PerformanceActionType.GridMoraCheck);

                // The check reads FlightSpec, not this run, so a below-GridMora result still set
                // from an earlier run triggers the warning again. The id of this warning is not
                // kept.
                if (FlightSpec.IsFlightBelowGridMora && !string.IsNullOrEmpty(FlightSpec.GridMoraWarning))
                {
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, $"{Strings.FlightBelowGridMora} - {Strings.FlightBelowGridMoraAdditinalMessage}", FlightSpec?.UniqueId);
                }
            }
            else
            {
                IsAwaitingGridMoraCalculation = false;
            }
        }

        public IMGridMoraDataProvider GridMoraDataProvider
        {
            get
            {
                // The provider is built once, on first access, from the navigation data for the
                // DepartureTime current at that moment, and the same instance is returned
                // afterwards.
                if (_gridMoraDataProvider == null)
                {
                    var navigationDataManager = NavigationDataManagerAccessor.Instance(DepartureTime, true);
                    _gridMoraDataProvider = new MGridMoraDataProvider(navigationDataManager.Repository.GridMoraElements);
                }
                return _gridMoraDataProvider;
            }
        }

        /// <summary>
        /// Returns true when no calculator exists yet; otherwise it delegates the decision to the
        /// existing calculator.
        /// </summary>
        private bool ShouldCalculateGridMora(EFlightSpecification flightSpec, EFlightLog flightLog)
        {
            if (GridMoraCalculator == null)
            {
                return true;
            }
            return GridMoraCalculator.ShouldPerformGridMoraCalculation(flightSpec, flightLog);
        }

        private void RaiseGridMoraCalculationEnded()
        {
            // Each raise logs a debug line before invoking the event; the null-conditional call
            // skips the event when it has no subscribers.
            ASLogManager.Instance.GetLogger(GetType()).Debug("PPS-4350 RaiseGridMoraCalculationEnded");
            GridMoraCalculationEnded?.Invoke(this, EventArgs.Empty);
        }

        private void RaiseGridMoraCalculationStarted()
        {
            ASLogManager.Instance.GetLogger(GetType()).Debug("PPS-4350 RaiseGridMoraCalculationStarted");
            GridMoraCalculationStarted?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>
        /// Replaces FlightSpec.FlightRules with a new rules object on every call, so any state held
        /// by the previous object is discarded.
        /// </summary>
        public void SetFlightRulesForFlight(FlightRulesType flightRuleType)
        {
            switch (flightRuleType)
            {
                case FlightRulesType.IFR:
                    FlightSpec.FlightRules = new EInstrumentalFlightRules();
                    break;

                case FlightRulesType.VFR:
                    FlightSpec.FlightRules = new EVisualFlightRules();
                    break;

                case FlightRulesType.IFRThenVFR:
                    FlightSpec.FlightRules = new IFRThenVFRFlightRule();
                    break;

                case FlightRulesType.VFRThenIFR:
                    FlightSpec.FlightRules = new VFRThenIFRFlightRule();
                    break;

                default:
                    // Any enum value outside the four handled ones stops the call with an
                    // exception and leaves the current flight rules unchanged.
                    throw new Exception("Unkown flight rules type");
            }
        }

        public void SetCalculationExceptionMessage(IPPSEXECalculation calculation)
        {
            // The previous exception notification is removed first, even when this calculation has
            // no exception, so a successful run clears an old error.
            ResetCalculationExceptionMessage(calculation);

            if (calculation.Exception != null)
            {
                // The message is shown unless the error code is
                // FlightRouteLocalButNotAvailableInNav and
                // ShowValidateLocalFlightMissingRouteWarning is false. For example, with that code
                // and the flag false, nothing is sent.
                if ((calculation.Input.InputDataValidationErrorCode != PPSExeCalculationInputDataValidationErrorCode.FlightRouteLocalButNotAvailableInNav) ||
                    (calculation.Input.InputDataValidationErrorCode == PPSExeCalculationInputDataValidationErrorCode.FlightRouteLocalButNotAvailableInNav && ShowValidateLocalFlightMissingRouteWarning))
                {
                    // The error code is stored alongside the notification id; both are reset
                    // together in ResetCalculationExceptionMessage.
                    m_LastCriticalMessageCalculationExceptionErrorCode = calculation.Input.InputDataValidationErrorCode;
                    m_LastCriticalMessageCalculationExceptionGuid = CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Critical, calculation.Exception.Message, FlightSpec?.UniqueId);
                }
            }
        }

        private void ResetCalculationExceptionMessage(IPPSEXECalculation calculation)
        {
            // Code and id are reset only when a notification id is stored; otherwise the fields
            // are left as they are.
            if (m_LastCriticalMessageCalculationExceptionGuid != Guid.Empty)
            {
                CInfoErrorController.Instance.RemoveNotification(m_LastCriticalMessageCalculationExceptionGuid);
                m_LastCriticalMessageCalculationExceptionErrorCode = PPSExeCalculationInputDataValidationErrorCode.None;
                m_LastCriticalMessageCalculationExceptionGuid = Guid.Empty;
            }
        }

        private void SetCalculationInputNotValidMessage(ICalculationInputDataValidationResult validationResult)
        {
            // Removing first keeps at most one input-validation notification alive, and a valid
            // result leaves none.
            ResetCalculationInputNotValidMessage();

            if (validationResult.IsValid == false)
            {
                // The error code is stored alongside the notification id so both describe the same
                // message.
                m_LastCriticalMessageCalculationInputNotValidErrorCode = validationResult.ValidationErrorCode;

                m_LastCriticalMessageCalculationInputNotValidGuid = CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Critical, validationResult.ValidationError, FlightSpec?.UniqueId);
            }
        }

        private void ResetCalculationInputNotValidMessage()
        {
            // Same pattern as ResetCalculationExceptionMessage: the code returns to None only when
            // a stored notification is actually removed.
            if (m_LastCriticalMessageCalculationInputNotValidGuid != Guid.Empty)
            {
                CInfoErrorController.Instance.RemoveNotification(m_LastCriticalMessageCalculationInputNotValidGuid);
                m_LastCriticalMessageCalculationInputNotValidErrorCode = PPSExeCalculationInputDataValidationErrorCode.None;
                m_LastCriticalMessageCalculationInputNotValidGuid = Guid.Empty;
            }
        }

        /// <summary>
        /// Clears both runway-analysis mass limits and the RWATLR text together, so none of them
        /// can outlive the others.
        /// </summary>
        private void ResetRunwayAnalysisValues()
        {
            FlightSpec.TakeOffMassLimitRunwayAnalysis = null;
            FlightSpec.LandingMassLimitRunwayAnalysis = null;
            RWATLR = string.Empty;
        }

        private IMAdditionalAirportInformationManager AdditionalAirportInformationManager
        {
            get
            {
                // The manager is created for User on first access and then reused for the life of
                // the controller.
                if (m_AdditionalAirportInformationManager == null)
                {
                    m_AdditionalAirportInformationManager = MAdditionalAirportInformationManager.CreateManagerInstance(User);
                }

                return m_AdditionalAirportInformationManager;
            }
        }

        /// <summary>
        /// DisableMainCalulation is a plain flag with no change notification.
        /// </summary>
        public bool DisableMainCalulation { get; set; }
        /// <summary>
        /// SetCalculationExceptionMessage reads this flag to decide whether the missing-local-route
        /// error is shown.
        /// </summary>
        public bool ShowValidateLocalFlightMissingRouteWarning { get; set; }

        /// <summary>
        /// Static, so every controller instance shares this one Pound instance.
        /// </summary>
        private static readonly IMassUnit s_DefaultMassUnit = new Pound();

        /// <summary>
        /// Notification that event occured.
        /// </summary>
        public static readonly IEvent PDFPathChangedEvent = new ASEvent("CFlightDataController::PDFPathChanged");

        /// <summary>
        /// Notification that event occured.
        /// </summary>
        public static readonly IEvent FlightLogReadyForPrint = new ASEvent("CFlightDataController::FlightLogReadyForPrint");

        /// <summary>
        /// User message that PDF was not generated.
        /// </summary>
        public static readonly IEvent PDFGenerationFailed = new ASEvent("CFlightDataController::PDFGenerationFailed");

        /// <summary>
        /// Fired when pfs atc pdf path has changed
        /// </summary>
        public static readonly IEvent ATCPDFPathChanged = new ASEvent("CFlightDataController:ATCPDFPathChanged");

        /// <summary>
        /// Fired when pps rschart pdf path has changed
        /// </summary>
        public static readonly IEvent RsChartsPDFPathChanged = new ASEvent("CFlightDataController:RsChartsPDFPathChanged");

        /// <summary>
        /// Fired when pps notams pdf path has changed
        /// </summary>
        public static readonly IEvent NOTAMSPDFPathChanged = new ASEvent("CFlightDataController:NOTAMSPDFPathChanged");

        /// <summary>
        /// Fired when pps wx has been fetched they are stored as pdfs
        /// </summary>
        public static readonly IEvent WXPDFPathChanged = new ASEvent("CFlightDataController:WXPDFPathChanged");

        /// <summary>
        /// Like the other events here, this is a single static instance shared by all controllers,
        /// and observers recognise it by reference.
        /// </summary>
        public static readonly IEvent SingleEngineOpsPDFPathChanged  = new ASEvent("CFlightDataController:SingleEngineOpsPDFPathChanged");

        /// <summary>
        /// RiskAssessmentPdfPathChanged is another static event instance shared by all controllers.
        /// </summary>
        public static readonly IEvent RiskAssessmentPdfPathChanged = new ASEvent("CFlightDataController:RiskAssessmentPdfPathChanged");

        /// <summary>
        /// * Fired when pps wants to ask user if already downloaded flightlog should be overwritten
        /// </summary>
        public static readonly IEvent CBFlightlogUploadAskIfAlreadyDownloadedFlightlogShouldBeOverwritten = new ASEvent("CFlightDataController::CBFlightlogUploadAskIfAlreadyDownloadedFlightlogShouldBeOverwritten");

        /// <summary>
        /// Fired when the aircraft has been updated
        /// </summary>
        public static readonly IEvent AircraftChangedEvent = new ASEvent("CFlightDataController::AircraftChanged");

        /// <summary>
        /// Event fired when the flight specification has changed
        /// </summary>
        public static IEvent FlightSpecificationChangedEvent = new ASEvent("CFlightDataController::FlightSpecChanged");

        /// <summary>
        /// Event fired when the flight log has changed
        /// </summary>
        public static IEvent FlightLogChangedEvent = new ASEvent("CFlightDataController::FlightLogChanged");

        /// <summary>
        /// Event fired when wanting to read values from any additional source EG LineManager
        /// </summary>
        public static IEvent RequestGuideItemValidation = new ASEvent("CFlightDataController::RequestGuideItemValidation");

        /// <summary>
        /// Fires when the initialize flightlevel has been changed
        /// </summary>
        public static IEvent InitializeFlightlevelEvent = new ASEvent("CFlightDataController::InitializeFlightlevel");

        /// <summary>
        /// Logging component.
        /// </summary>
        private static Logger m_log = ASLogManager.Instance.GetLogger(typeof(CFlightDataController));

        /// <summary>
        /// Handler signature for subscribers that receive route compare results in
        /// RouteCompareEventArgs.
        /// </summary>
        public delegate void RouteCompareCompletedHandler(object sender, RouteCompareEventArgs arsg);

        /// <summary>
        /// Has the same shape as RouteCompareCompletedHandler and takes the same
        /// RouteCompareEventArgs, used for in-progress notifications.
        /// </summary>
        public delegate void RouteCompareInProgressHandler(object sender, RouteCompareEventArgs arsg);

    }
}
