/*
 * Singleton that sends a DTO flight log to the remote flight plan validation service and turns the
 * reply into an EFlightValidationResult. Error entries whose codes carry the service's own
 * exception or stack markers are logged as critical and removed from the reply. A failed reply is
 * then marked valid only if it contains a "(R)ROUTE152" error. The error text is built from the
 * filtered reply: a success message, the ROUTE152 description alone, a list of IFPS errors, or
 * else a list of input validation errors.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASFlight.Entity.FlightValidation;
using SelnoTix.Domain.ASFlight.Entity.FlightLog;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Utility.ASErrorHandling;
using FlightPlanValidationAndRouteAssistanceServiceReference = SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference;

namespace SelnoTix.Domain.ASFlight.Mediator.Validation
{
    public class MNMDTOFlightValidationManager
    {
        #region Singelton implementation

        private static readonly Object syncLock = new Object();
        private static MNMDTOFlightValidationManager instance = null;
        
        // Lazy instantiation.
        public static MNMDTOFlightValidationManager Instance
        {
            get
            {
                // Double-checked locking: the unlocked check avoids taking the lock after
                // creation, and the locked check stops two threads that both saw null from
                // creating two instances.
                if (instance == null)
                {
                    lock (syncLock)
                    {
                        if (instance == null)
                        {
                            instance = new MNMDTOFlightValidationManager();
                        }
                    }
                }
                return instance;
            }
        }

        private MNMDTOFlightValidationManager()
        {
        }

        #endregion

        private static ASLog m_logger = ASLogManager.Instance.GetLogger(typeof(MNMDTOFlightValidationManager));

        public EFlightValidationResult ValidateFlight(SelnoTix.Domain.ServiceInterfaces.Entity.EDTOFlightLog dtoFlightLog)
        {
            // Nothing is caught here, so service call failures reach the caller.
            var flightPlanValidationReply = WebServiceFactoryFacade.GetFlightPlanValidationService().ValidateViaFlightLog(dtoFlightLog);
            return ConvertToFlightValidationResult(flightPlanValidationReply);
        }

        private EFlightValidationResult ConvertToFlightValidationResult(FlightPlanValidationAndRouteAssistanceServiceReference.clsFlightPlanValidationReply flightPlanValidationReply)
        {
            var result = new EFlightValidationResult();
            // A null reply gives a default result with no error text.
            if (flightPlanValidationReply == null)
            {
                return result;
            }

            result.IsNMValid = flightPlanValidationReply.IsValid;

            if (!result.IsNMValid)
            {
                if (flightPlanValidationReply.IfpsErrors != null && flightPlanValidationReply.IfpsErrors.Length > 0)
                {
                    List<FlightPlanValidationAndRouteAssistanceServiceReference.IFPSError> temp = new List<FlightPlanValidationAndRouteAssistanceServiceReference.IFPSError>();
                    foreach (var e in flightPlanValidationReply.IfpsErrors)
                    {
                        // Logging needs a non-empty description, but the entry is removed whether
                        // or not it was logged.
                        if (e.Code.Contains("ASNMServiceErrorException") && !string.IsNullOrEmpty(e.Description))
                        {
                            m_logger.CriticalError(string.Format("NM Flight validation: {0}", e.Description));
                        }
                        if (e.Code.Contains("ASNMServiceErrorStack") && !string.IsNullOrEmpty(e.Description))
                        {
                            m_logger.CriticalError(string.Format("NM Flight validation: {0}", e.Description));
                        }
                        if (!e.Code.Contains("ASNMServiceErrorException") && !e.Code.Contains("ASNMServiceErrorStack"))
                        {
                            temp.Add(e); //remove AS Service reply errors from error list
                        }
                    }
                    // The filtered array is written back into the reply, so both helpers below see
                    // only the remaining errors.
                    flightPlanValidationReply.IfpsErrors = temp.ToArray();
                    
                }


                // Replaces the service's false verdict: the flight counts as valid exactly when a
                // ROUTE152 error is present.
                result.IsNMValid = DoesValidationReplyContainROUTE152Error(flightPlanValidationReply);
            }
            
            result.NMValidationError = GetValidationErrorText(flightPlanValidationReply);
            return result;
        }

        private string GetValidationErrorText(FlightPlanValidationAndRouteAssistanceServiceReference.clsFlightPlanValidationReply flightPlanValidationReply)
        {
            string result = string.Empty;
            if (flightPlanValidationReply==null)
            {
                return result;
            }

            // A valid reply yields this fixed message regardless of any error arrays.
            if (flightPlanValidationReply.IsValid)
                return "FPL validation succeeded";

            if (flightPlanValidationReply.IfpsErrors != null && flightPlanValidationReply.IfpsErrors.Length != 0)
            {
                result = string.Format("FPL validation failed{0}", Environment.NewLine);
                result += "ERRORS:";
                        foreach (var e in flightPlanValidationReply.IfpsErrors)
                {
                            // Compared case-insensitively; on a match, the text already built is
                            // replaced by that description alone and the loop stops. With errors
                            // [A, ROUTE152, B], the text is just the ROUTE152 description.
                            if (e.Code.ToUpperInvariant() == "(R)ROUTE152")
                                {
                                    //just display ROUTE152 error only
                                    result = e.Description;
                                    break;
                                }

                    result += string.Format("{0}{1}: {2}", Environment.NewLine, e.Code, e.Description);
                        }
                
                return result;
            }

            // Input validation errors are reported only when no IFPS errors remain.
            if (flightPlanValidationReply.InputValidationErrors != null && flightPlanValidationReply.InputValidationErrors.Length != 0)
            {
                result = string.Format("FPL validation failed{0}", Environment.NewLine);
                result += "ERRORS:";
                foreach (var e in flightPlanValidationReply.InputValidationErrors)
                {
                    result += string.Format("{0}{1}: {2}", Environment.NewLine, e.Code, e.Description);
                }
                return result;
            }
            // An invalid reply with no errors of either kind gives an empty string.
            return result;
        }

        private bool DoesValidationReplyContainROUTE152Error(FlightPlanValidationAndRouteAssistanceServiceReference.clsFlightPlanValidationReply flightPlanValidationReply)
        {
            bool result = false;
            if (flightPlanValidationReply == null)
            {
                return false;
            }

            if (flightPlanValidationReply.IsValid)
                return false;

            // Only IFPS errors are searched; input validation errors never make this true.
            if (flightPlanValidationReply.IfpsErrors != null && flightPlanValidationReply.IfpsErrors.Length != 0)
            {
                foreach (var e in flightPlanValidationReply.IfpsErrors)
                {
                    if (e.Code.ToUpperInvariant() == "(R)ROUTE152")
                    {
                        result = true;
                        break;
                    }
                }
                return result;
            }
            return false;
        }
    }
}
