/*
 * Builds an NM flight-plan validation request (an EDTOFlightLog) either from an EFlightLog whose
 * parent is an EFlightSpecification or from loose flight parameters, and passes it to the
 * validation manager held by NMValidationManagerLocator. Each public ValidateFlight path first
 * goes through a GetDTOFlightLog overload, which calls CreateEDTOFlightLog and then patches fields
 * such as the item 18 code, flight rules, flight type and ZZZZ airport designators. It then ends
 * in ValidateFlight(EDTOFlightLog), which returns the manager's result. Private helpers turn a
 * clsFlightPlanValidationReply into an EFlightValidationResult, log service-communication errors
 * and compose a readable error text. All callers share one lazily created instance and a static
 * logger.
 */
using SelnoTix.Domain.ServiceInterfaces.Entity;
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.Time;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.Entity.FlightValidation;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Domain.ASFlight.NMValidationHandling;
using SelnoTix.Utility.ASUnits;

namespace SelnoTix.Domain.ASFlight.Mediator.Validation
{
    using Utility.ASUnits.Length;

    /// <summary>
    /// Holds no per-call state, so one shared instance serves every validation; all inputs travel
    /// through method parameters.
    /// </summary>
    public class MNMFlightValidationManager
    {
        /// <summary>
        /// Created on the first call to Instance and reused afterwards.
        /// </summary>
        private static MNMFlightValidationManager m_Instance;

        /// <summary>
        /// Used only to report NM service communication errors found in a validation reply.
        /// </summary>
        private static ASLog m_logger = SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(typeof(MNMFlightValidationManager));
        /// <summary>
        /// The private constructor makes Instance the only way to obtain an object.
        /// </summary>
        private MNMFlightValidationManager() { }

        public static MNMFlightValidationManager Instance()
        {
            // The first call creates the instance and stores it, and every later call returns that
            // same object.
            return m_Instance ?? (m_Instance = new MNMFlightValidationManager());
        }

        /// <summary>
        /// Validates the flight in the eFlightLog as filed in NM validation.
        /// </summary>
        /// <param name="flightlog"></param>
        /// <returns></returns>
        public EFlightValidationResult ValidateFlight(EFlightLog flightlog)
        {
            // If the log's parent is not a usable flight specification, this is null, and the
            // overload below then returns null without contacting NM.
            EDTOFlightLog dtoFlightLog = GetDTOFlightLog(flightlog);
            return ValidateFlight(dtoFlightLog);
        }

        /// <summary>
        /// Validates the flight as specified by the parameters as filed in NM validation
        /// </summary>
        /// <param name="flightSpecification"></param>
        /// <param name="flightlevel"></param>
        /// <param name="departureAirport"></param>
        /// <param name="destinationAirport"></param>
        /// <param name="departureTime"></param>
        /// <param name="ATCRoute"></param>
        /// <param name="ATCItem18"></param>
        /// <param name="routeDistance"></param>
        /// <param name="flightTime"></param>
        /// <param name="flightRules"></param>
        /// <param name="shouldZZZZBeUsedAsDepartureAirportDesignator"></param>
        /// <param name="shouldZZZZBeUsedAsDestinationAirportDesignator"></param>
        /// <returns></returns>
        public EFlightValidationResult ValidateFlight(IEFlightSpecification flightSpecification, int flightlevel,
            IAirport departureAirport, IAirport destinationAirport, DateTime departureTime, string ATCRoute,
            string ATCItem18, ASLength routeDistance, ASTime flightTime, IEFlightRules flightRules,
            bool shouldZZZZBeUsedAsDepartureAirportDesignator = false, bool shouldZZZZBeUsedAsDestinationAirportDesignator = false)
        {
            // These checks repeat the guard in GetDTOFlightLog, so missing input gives a null
            // result here instead of a null DTO being dereferenced further down.
            if (flightSpecification == null || flightSpecification.User == null || flightSpecification.Aircraft == null || flightlevel == 0 ||
                departureAirport == null || destinationAirport == null || departureTime == DateTime.MinValue || String.IsNullOrEmpty(ATCRoute))
            {
                return null;
            }

            // ATCItem18 is copied only as a raw code string here; the structured item 18 list is
            // added below only for an EFlightSpecification.
            EDTOFlightLog dtoFlightLog = GetDTOFlightLog(flightSpecification, flightlevel, departureAirport, destinationAirport, departureTime, ATCRoute, ATCItem18, routeDistance, flightTime, flightRules);

            // Only the concrete EFlightSpecification exposes what the rule, type and item 18
            // mapping below needs; other implementations are sent as CreateEDTOFlightLog built
            // them.
            EFlightSpecification extendedFlightSpecification = flightSpecification as EFlightSpecification;

            if (extendedFlightSpecification != null)
            {
                // The mapped enum overwrites whatever flight rules CreateEDTOFlightLog put on the
                // DTO.
                EDTOATCFlightRules flightRulesEnum = GetFlightRules(flightRules);
                dtoFlightLog.FlightSpecification.ATCData.FlightRules = flightRulesEnum;
                // Both pure visual flights and flights that start visual are marked as VFR, while
                // IFR-first flights are not.
                if (flightRulesEnum == EDTOATCFlightRules.Visual || flightRulesEnum == EDTOATCFlightRules.VFRFirst)
                {
                    dtoFlightLog.FlightSpecification.IsVFRFlight = true;
                }

                EDTOATCFlightType flightTypeEnum = GetFlightType(extendedFlightSpecification);
                dtoFlightLog.FlightSpecification.ATCData.ATCFlightType = flightTypeEnum;

                // This returns null only when the specification is null, which cannot happen
                // inside this block, so the list is replaced whenever this branch runs.
                EDTOATCOtherItemFieldList otherItemFieldList = GetATCOtherItemFieldList(extendedFlightSpecification);

                if (otherItemFieldList != null)
                {
                    dtoFlightLog.FlightSpecification.ATCData.ATCOtherItemFieldList = otherItemFieldList;
                }
            }

            // The ZZZZ overrides run after the DTO is built, so they replace the ICAO code that
            // CreateEDTOFlightLog filled in from the airport objects.
            if (shouldZZZZBeUsedAsDepartureAirportDesignator)
            {
                dtoFlightLog.FlightSpecification.DepartureAirport.ICAOCode = "ZZZZ";
            }

            if (shouldZZZZBeUsedAsDestinationAirportDesignator)
            {
                dtoFlightLog.FlightSpecification.DestinationAirport.ICAOCode = "ZZZZ";
            }

            // Sends the completed DTO to NM through the same path as the other overloads.
            return ValidateFlight(dtoFlightLog);
        }

        /// <summary>
        /// Resolves the DTO flight plan validation enum values for flight rules based on the domain based flightRules param.
        /// </summary>
        /// <param name="flightRules"></param>
        /// <returns>EDTOATCFlightRules</returns>
        private EDTOATCFlightRules GetFlightRules(IEFlightRules flightRules)
        {
            // A missing rule object is filed as plain IFR.
            if (flightRules == null)
            {
                return EDTOATCFlightRules.IFR;
            }

            // The checks are tried in order and the first matching type wins; any type not listed,
            // including plain IFR rules, falls through to IFR.
            if (flightRules is IFRThenVFRFlightRule)
            {
                return EDTOATCFlightRules.IFRFirst;
            }
            if(flightRules is VFRThenIFRFlightRule)
            {
                return EDTOATCFlightRules.VFRFirst;
            }
            if(flightRules is EVisualFlightRules)
            {
                return EDTOATCFlightRules.Visual;
            }

            return EDTOATCFlightRules.IFR;
        }

        /// <summary>
        /// Resolves the DTO flight plan validation flight type based on the flight specification's ATC type of flight.
        /// </summary>
        /// <param name="flightSpecification"></param>
        /// <returns>EDTOATCFlightType</returns>
        private EDTOATCFlightType GetFlightType(IEFlightSpecification flightSpecification)
        {
            // A missing specification or type of flight is filed as scheduled.
            if (flightSpecification == null)
            {
                return EDTOATCFlightType.Scheduled;
            }
            IEATCTypeOfFlight pEATCFlightType = flightSpecification.ATCTypeOfFlight;
            if (pEATCFlightType == null)
            {
                return EDTOATCFlightType.Scheduled;
            }

            switch (pEATCFlightType.Type)
            {
                case IEATCTypeOfFlightEnum.GeneralAviation : return EDTOATCFlightType.General;
                case IEATCTypeOfFlightEnum.Special: return EDTOATCFlightType.Special;
                case IEATCTypeOfFlightEnum.Informational: return EDTOATCFlightType.Informational;
                case IEATCTypeOfFlightEnum.Military: return EDTOATCFlightType.Military;
                // Any domain value without its own case, including a scheduled flight, maps to
                // Scheduled.
                default: return EDTOATCFlightType.Scheduled;
            }
        }

        /// <summary>
        /// Builds the DTO other item field list from the flight specification's ATCItem18 entries, joining the values of entries that share a key.
        /// </summary>
        /// <param name="flightSpecification"></param>
        /// <returns></returns>
        private EDTOATCOtherItemFieldList GetATCOtherItemFieldList(EFlightSpecification flightSpecification)
        {
            // Callers treat null as "keep the list CreateEDTOFlightLog produced".
            if (flightSpecification == null) { return null; }
            var EDTOATCOtherItemFieldList = new EDTOATCOtherItemFieldList();
            // The loop works on a copy of the entries, so it never touches the specification's own
            // item 18 list.
            var otherItemFieldList = flightSpecification.ATCItem18.GetFieldListCopy();
            List<EDTOATCOtherItemField> EDTOATCOtherItemFields = new List<EDTOATCOtherItemField>();

            foreach (IATCItem18Entry otherItemField in otherItemFieldList)
            {
                EDTOATCOtherItemField dtoATCOtherItemField = new EDTOATCOtherItemField();
                // Entries are grouped by KeyName, and the first entry with a given KeyName fixes
                // that field's position in the output.
                if (EDTOATCOtherItemFields.Any(f => f.Key == otherItemField.KeyName))
                {
                    dtoATCOtherItemField = EDTOATCOtherItemFields.First(f => f.Key == otherItemField.KeyName);
                    // A repeated key appends its value after a space; for example, entries with
                    // Key "X" and values "A" then "B" give the single field "X/A B".
                    dtoATCOtherItemField.Text = dtoATCOtherItemField.Text + " " + otherItemField.Value;
                }
                else
                {
                    dtoATCOtherItemField.Key = otherItemField.KeyName;
                    // The text starts with Key and a slash, while grouping compares KeyName.
                    dtoATCOtherItemField.Text = otherItemField.Key + "/" + otherItemField.Value;
                    EDTOATCOtherItemFields.Add(dtoATCOtherItemField);
                }
            }
            EDTOATCOtherItemFieldList.ATCOtherItemFields = EDTOATCOtherItemFields;
            return EDTOATCOtherItemFieldList;
        }

        /// <summary>
        /// Validates the flight as specified by the dtoFlightLog as filed in NM validation
        /// </summary>
        /// <param name="dtoFlightLog"></param>
        /// <returns></returns>
        public EFlightValidationResult ValidateFlight(EDTOFlightLog dtoFlightLog)
        {
            // A null request is never sent; the caller receives null instead of a validation
            // result.
            if (dtoFlightLog == null) { return null; }
            // The actual NM call and its conversion to EFlightValidationResult happen in the
            // located validation manager.
            return SelnoTix.Domain.ASFlight.NMValidationHandling.NMValidationManagerLocator.ValidationManager.RequestNMValidationResult(dtoFlightLog);
        }

        /// <summary>
        /// Constructs the corresponding EDTOFlightLog for a clsFlightPlanValidationRequest based on the specified parameters.
        /// </summary>
        /// <param name="flightSpecification"></param>
        /// <param name="flightlevel"></param>
        /// <param name="departureAirport"></param>
        /// <param name="destinationAirport"></param>
        /// <param name="departureTime"></param>
        /// <param name="ATCRoute"></param>
        /// <param name="ATCItem18"></param>
        /// <param name="routeDistance"></param>
        /// <param name="routeTime"></param>
        /// <param name="flightRules"></param>
        /// <returns></returns>
        public EDTOFlightLog GetDTOFlightLog(IEFlightSpecification flightSpecification, int flightlevel,
            IAirport departureAirport, IAirport destinationAirport, DateTime departureTime, string ATCRoute,
            string ATCItem18, ASLength routeDistance, ASTime routeTime, IEFlightRules flightRules)
        {
            // Any missing mandatory input makes the method return null; the ValidateFlight
            // overload checks the same conditions first.
            if (flightSpecification == null || flightSpecification.User == null || flightSpecification.Aircraft == null || flightlevel == 0 ||
               departureAirport == null || destinationAirport == null || departureTime == DateTime.MinValue || String.IsNullOrEmpty(ATCRoute))
            {
                return null;
            }

            // The distance is sent as whole nautical miles, and a missing distance is sent as 0.
            int distanceIn = 0;
            if (routeDistance != null)
            {
                // Math.Round with zero digits uses banker's rounding, so 123.6 NM gives 124, 123.5
                // gives 124 and 122.5 gives 122.
                distanceIn = (int) Math.Round(routeDistance.In<NauticalMile>(), 0); ;
            }

            // A missing route time is sent as 0 minutes.
            double routeMinutes = routeTime?.InMinutes() ?? 0;

            // The cruise speed is looked up from the aircraft at the requested flight level.
            EDTOFlightLog dtoFlightLog = SelnoTix.Domain.ASFlight.NMValidationHandling.NMValidationManagerLocator.ValidationManager.CreateEDTOFlightLog(flightSpecification.User, flightSpecification.Aircraft,
                flightRules, flightSpecification.ATCTypeOfFlight, flightSpecification.Aircraft.GetCruiseSpeed(flightlevel), departureAirport, destinationAirport,
                departureTime, flightlevel, ATCRoute, distanceIn
                , routeMinutes);

            // The item 18 text goes out exactly as given, including null or empty.
            dtoFlightLog.FlightSpecification.ATCItem18Code = ATCItem18;

            return dtoFlightLog;
        }

        /// <summary>
        /// Constructs the corresponding EDTOFlightLog for a clsFlightPlanValidationRequest based on the specified EFlightLog.
        /// </summary>
        /// <param name="flightlog"></param>
        /// <returns></returns>
        public EDTOFlightLog GetDTOFlightLog(EFlightLog flightlog)
        {
            // Only a log whose parent is an EFlightSpecification with a non-empty ATC route can be
            // validated; anything else returns null.
            EFlightSpecification flightSpecification = flightlog.Parrent as EFlightSpecification;

            if (flightSpecification == null || flightSpecification.FlightRoute == null || string.IsNullOrEmpty(flightSpecification.FlightRoute.ATCRoute))
            {
                return null;
            }

            // The filed route can differ from FlightRoute.ATCRoute, depending on
            // UseSpecifiedATCRoutingForFiling.
            string atcRoute = GetATCRoute(flightSpecification,
                flightSpecification.FlightRoute, flightSpecification.UseSpecifiedATCRoutingForFiling);

            int distanceIn = 0;

            if (flightSpecification.FlightRoute.RouteDistance != null)
            {
                // This rounds the same way as the other overload, for example 99.5 NM is sent as
                // 100.
                distanceIn = (int)Math.Round(flightSpecification.FlightRoute.RouteDistance.InNauticalMiles(), 0); ;
            }

            // The flight level comes from the specification itself, not from a caller parameter.
            int cruiseSpeed = flightSpecification.Aircraft.GetCruiseSpeed(flightSpecification.Flightlevel);
            // As in the overload above, a null RouteTime is sent as 0 minutes.
            double routeMinutes = flightSpecification.FlightRoute.RouteTime?.In(new Minute()) ?? 0;

            var dtoFlightLog = SelnoTix.Domain.ASFlight.NMValidationHandling.NMValidationManagerLocator.ValidationManager.CreateEDTOFlightLog(flightSpecification.User, flightSpecification.Aircraft,
                flightSpecification.FlightRules, flightSpecification.ATCTypeOfFlight, cruiseSpeed, flightSpecification.DepartureAirport, flightSpecification.DestinationAirport,
                flightSpecification.DepartureTime, flightSpecification.Flightlevel, atcRoute, distanceIn
                , routeMinutes);

            // ZZZZ is the designator ICAO flight plans use for an aerodrome without a location
            // indicator; here the specification's own flags decide it, after the DTO is built.
            CheckAndApplyZZZZAirports(flightSpecification, dtoFlightLog);

            // Unlike the parameter overload, item 18 here is the specification's ATCItem18 object
            // rendered with ToString.
            dtoFlightLog.FlightSpecification.ATCItem18Code = flightSpecification.ATCItem18.ToString();
          
            return dtoFlightLog;
        }

        /// <summary>
        /// Each flag only ever sets ZZZZ, and an unset flag leaves the code CreateEDTOFlightLog
        /// chose.
        /// </summary>
        private void CheckAndApplyZZZZAirports(IEFlightSpecification flightSpec, EDTOFlightLog dtoFlightLog)
        {
            if (flightSpec.ShouldZZZZBeUsedAsDepartureAirportDesignator)
            {
                dtoFlightLog.FlightSpecification.DepartureAirport.ICAOCode = "ZZZZ";
            }

            if (flightSpec.ShouldZZZZBeUsedAsDestinationAirportDesignator)
            {
                dtoFlightLog.FlightSpecification.DestinationAirport.ICAOCode = "ZZZZ";
            }
        }

        /// <summary>
        /// Formats the specified flightspec route based on whether to use ATCRouting.
        /// If true: The specified ATCRouting will be used in filing, otherwise the planned route string will be used.
        /// </summary>
        /// <param name="flightSpec"></param>
        /// <param name="route"></param>
        /// <param name="useSpecifiedATCRoutingForFiling"></param>
        /// <returns></returns>
        public string GetATCRoute(IEFlightSpecification flightSpec, EFlightRoute route, bool useSpecifiedATCRoutingForFiling)
        {
            // An empty string is returned instead of null when there is nothing to format.
            if(flightSpec == null || route == null)
            {
                return string.Empty;
            }
            // The choice between the specified ATC routing and the planned route string is made by
            // the extension method on the specification.
            return flightSpec.GetATCRoute(route, useSpecifiedATCRoutingForFiling);
        }

        /// <summary>
        /// Converts the DTO response to a more simple object
        /// </summary>
        /// <param name="flightPlanValidationReply"></param>
        /// <returns></returns>
        private EFlightValidationResult ConvertToFlightValidationResult(clsFlightPlanValidationReply flightPlanValidationReply)
        {
            // The caller always gets an object back; an absent reply gives default values.
            EFlightValidationResult flightValidationResult = new EFlightValidationResult();

            if (flightPlanValidationReply == null)
            {
                return flightValidationResult;
            }

            // A valid reply keeps IsNMValid true, leaves the error lists untouched and gets the
            // success text below.
            flightValidationResult.IsNMValid = flightPlanValidationReply.IsValid;

            if (!flightValidationResult.IsNMValid)
            {

                // The loop splits the IFPS errors. Service communication errors are logged as
                // critical when they have a description, and every other error is kept.
                if (flightPlanValidationReply.IfpsErrors != null && flightPlanValidationReply.IfpsErrors.Length > 0)
                {
                    List<IFPSError> IfpsErrors = new List<IFPSError>();

                    foreach (IFPSError error in flightPlanValidationReply.IfpsErrors)
                    {
                        // Checking for special Error types which communicates that there were er a problem in the communication with NM
                        if (error.Code.Contains("ASNMServiceErrorException") && !String.IsNullOrEmpty(error.Description))
                        {
                            m_logger.CriticalError($"NM Flight validation: {error.Description}");
                        }
                        if (error.Code.Contains("ASNMServiceErrorStack") && !String.IsNullOrEmpty(error.Description))
                        {
                            m_logger.CriticalError($"NM Flight validation: {error.Description}");
                        }

                        // Codes containing either marker are dropped even when their description
                        // is empty and nothing was logged.
                        if (!error.Code.Contains("ASNMServiceErrorException") && !error.Code.Contains("ASNMServiceErrorStack"))
                        {
                            IfpsErrors.Add(error);
                        }
                    }
                    // The reply is changed in place, so the error lists and error text built below
                    // never show the service communication errors.
                    flightPlanValidationReply.IfpsErrors = IfpsErrors.ToArray();
                }

                // An invalid reply is reported as NM-valid only when one of its remaining IFPS
                // errors has code (R)ROUTE152, as the helper's own summary describes.
                flightValidationResult.IsNMValid = DoesValidationReplyContainROUTE152Error(flightPlanValidationReply);

                // Null arrays become empty lists, so callers can enumerate the errors without a
                // null check.
                flightValidationResult.NMValidationErrors = flightPlanValidationReply.IfpsErrors == null
                    ? new List<IFPSError>()
                    : new List<IFPSError>(flightPlanValidationReply.IfpsErrors);

                flightValidationResult.NMInputErrors = flightPlanValidationReply.InputValidationErrors == null
                    ? new List<InputValidationError>()
                    : new List<InputValidationError>(flightPlanValidationReply.InputValidationErrors);
            }
            // The text is built from the filtered reply, so it agrees with the error lists above.
            flightValidationResult.NMValidationError = GetValidationErrorText(flightPlanValidationReply);
            return flightValidationResult;
        }

        private string GetValidationErrorText(clsFlightPlanValidationReply flightPlanValidationReply)
        {
            // A null reply, or an invalid reply with no errors of either kind, gives an empty
            // string.
            string errorText = string.Empty;
            if (flightPlanValidationReply == null)
            {
                return errorText;
            }

            if (flightPlanValidationReply.IsValid)
            {
                return "FPL validation succeeded";
            }

            // IFPS errors take precedence, and input validation errors are listed only when there
            // are no IFPS errors.
            if (flightPlanValidationReply.IfpsErrors != null && flightPlanValidationReply.IfpsErrors.Length > 0)
            {
                errorText = "FPL validation failed" + Environment.NewLine;
                errorText += "ERRORS:";
                foreach (IFPSError error in flightPlanValidationReply.IfpsErrors)
                {
                    // Found at any position, a (R)ROUTE152 error replaces the whole text with its
                    // own description and stops the loop. For example, errors A then (R)ROUTE152
                    // give only the (R)ROUTE152 description.
                    if (error.Code.ToUpperInvariant() == "(R)ROUTE152")
                    {
                        errorText = error.Description;
                        break;
                    }

                    // Each error adds a line "Code: Description" under the "ERRORS:" heading.
                    errorText = errorText + Environment.NewLine + $"{error.Code}: {error.Description}";

                }
                return errorText;
            }

            // Input validation errors get the same heading and line format as IFPS errors.
            if (flightPlanValidationReply.InputValidationErrors != null && flightPlanValidationReply.InputValidationErrors.Length > 0)
            {
                errorText = "FPL validation failed" + Environment.NewLine;
                errorText += "ERRORS:";
                foreach (InputValidationError error in flightPlanValidationReply.InputValidationErrors)
                {
                    errorText = errorText + Environment.NewLine + $"{error.Code}: {error.Description}";
                }
                return errorText;
            }

            return errorText;

        }

        /// <summary>
        /// If the specified reply have an error with the code ROUTE152 the error is returned and the flight is regarded as controlled in regards to validation.
        /// </summary>
        /// <param name="flightPlanValidationReply"></param>
        /// <returns></returns>
        private bool DoesValidationReplyContainROUTE152Error(clsFlightPlanValidationReply flightPlanValidationReply)
        {
            // The code comparison is case-insensitive because of ToUpperInvariant, so
            // "(r)route152" matches too.
            bool hasROUTE152Error = false;
            if (flightPlanValidationReply == null)
            {
                return false;
            }

            // A valid reply never counts as having the error, even if its error array is filled.
            if (flightPlanValidationReply.IsValid)
            {
                return false;
            }

            // Only IFPS errors are searched; input validation errors never count.
            if (flightPlanValidationReply.IfpsErrors != null && flightPlanValidationReply.IfpsErrors.Length > 0)
            {
                foreach (IFPSError error in flightPlanValidationReply.IfpsErrors)
                {
                    if (error.Code.ToUpperInvariant() == "(R)ROUTE152")
                    {
                        hasROUTE152Error = true;
                        break;
                    }
                }
                return hasROUTE152Error;
            }

            return false;
        }


    }
}
