/*
 * Checks the inputs of a PPS execution calculation before it runs and reports the first problem
 * found as a result object with a validity flag, a message and an error code. The public entry
 * point first checks that the flight specification, its aircraft and the aircraft type exist, and
 * goes on to the route checks only for the Main calculation type. Those checks look at the ALT1
 * route, then the ALT2 route, and then at local flights that have no route to the destination.
 * Each check returns as soon as it fails, so later checks run only when the earlier ones have
 * passed.
 */
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces;
using SelnoTix.Domain.ASFlight.Ressources;
using System;
using System.Linq;
using SelnoTix.Domain.ASRoute;
using Strings = SelnoTix.Domain.ASFlight.Ressources.Strings;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASFlight.FlightSpecification;
 using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.Mediator;

namespace SelnoTix.Domain.ASFlight.PPSEXECalculation
{
    /// <summary>
    /// Starts out valid. Callers read ValidationErrorCode to tell which check failed, and
    /// ValidationError stays unset until a check fails.
    /// </summary>
    public class PPSExeCalculationInputDataValidationResult : ICalculationInputDataValidationResult
    {
        /// <summary>
        /// With these defaults, a result that no check has touched reports success with the code
        /// NotSet.
        /// </summary>
        public PPSExeCalculationInputDataValidationResult()
        {
            IsValid = true;
            ValidationErrorCode = PPSExeCalculationInputDataValidationErrorCode.NotSet;
        }
        public bool IsValid { get; set; }

        public string ValidationError { get; set; }

        public PPSExeCalculationInputDataValidationErrorCode ValidationErrorCode { get; set; }
    }
    public class PPSExeCalculationInputDataValidator : ICalculationInputDataValidator
    {
        /// <summary>
        /// The null checks run in the order specification, aircraft, aircraft type, so the
        /// aircraft-type message can read Aircraft.Name without a null aircraft.
        /// </summary>
        public ICalculationInputDataValidationResult ValidatePPSExeCalculationInput(IEFlightSpecification flightSpecification, EFlightRoute flightRoute, EFlightCalculationType calculationType, ASMass landingMass)
        {
            PPSExeCalculationInputDataValidationResult retval = new PPSExeCalculationInputDataValidationResult();

            if (flightSpecification == null)
            {
                retval.IsValid = false;
                retval.ValidationError = "Flight specification is missing";
                retval.ValidationErrorCode = PPSExeCalculationInputDataValidationErrorCode.MissingFlightSpecification;
                return retval;
            }

            if (flightSpecification.Aircraft == null)
            {
                retval.IsValid = false;
                retval.ValidationError = "Aircraft is missing";
                retval.ValidationErrorCode = PPSExeCalculationInputDataValidationErrorCode.MissingAircraft;
                return retval;
            }

            if (flightSpecification.Aircraft.Type == null)
            {
                retval.IsValid = false;
                retval.ValidationError = $"Aircraft type could not be retrieved from Aircraft: {flightSpecification.Aircraft.Name}";
                retval.ValidationErrorCode = PPSExeCalculationInputDataValidationErrorCode.MissingAircraftType;
                return retval;
            }

            // Any calculation type other than Main counts as valid once the three null checks
            // pass.
            if (calculationType == EFlightCalculationType.Main)
            {
                return ValidatePPSExeMainCalculationInput(flightSpecification, flightRoute, landingMass);
            }

            return retval;
        }
        /// <summary>
        /// Builds its own result, so the first failing check returns its error, and the result
        /// stays valid if none fails.
        /// </summary>
        private ICalculationInputDataValidationResult ValidatePPSExeMainCalculationInput(IEFlightSpecification flightSpecification, EFlightRoute flightRoute, ASMass landingMass)
        {
            PPSExeCalculationInputDataValidationResult retval = new PPSExeCalculationInputDataValidationResult();

            var session = flightSpecification as EFlightSpecification;
            // The whole ALT1 check is skipped when the alternate or its route is missing, or when
            // landingMass is not above zero pounds.
            if (session.ALT1 != null && session.ALT1Route != null && landingMass > ASMass.Create<Pound>(0))
            {
                // A flight level of zero or below fails here, before the maximum-level calculation
                // is consulted.
                if (session.ALT1Route.FlightLevel <= 0)
                {
                    retval.IsValid = false;
                    retval.ValidationError = "Flightlevel for ALT1 route is 0 or lower";
                    retval.ValidationErrorCode = PPSExeCalculationInputDataValidationErrorCode.ALT1FlightlevelZeroOrLower;
                    return retval;
                }

                // Hands the ceiling check to MFlightLevelCalculator, passing the route type and
                // landing mass it needs to compute the highest valid level.
                FlightLevelHigherThanMaxValidationResult validationResult = MFlightLevelCalculator.IsFlightlevelHigherThanMax(session, session.ALT1Route, SpecificRouteType.Alternate1, landingMass);
                if (validationResult.HigherThanMax)
                {
                    retval.IsValid = false;
                    // Uses the calculator's own message when it has one. Otherwise it builds one
                    // from HighestValidFlightLevel, so 250 gives "Reduce to FL250 or below".
                    retval.ValidationError = string.IsNullOrEmpty(validationResult.ErrorMessage) ? $"Flightlevel for ALT1 route is too high. Reduce to FL{validationResult.HighestValidFlightLevel} or below due to aircraft performance" : validationResult.ErrorMessage;
                    retval.ValidationErrorCode = PPSExeCalculationInputDataValidationErrorCode.ALT1FlightlevelTooHigh;
                    return retval;
                }
            }

            // Runs the same two checks as ALT1 with the ALT2 error codes, and is reached only when
            // ALT1 passed or was skipped.
            if (session.ALT2 != null && session.ALT2Route != null && landingMass > ASMass.Create<Pound>(0))
            {
                if (session.ALT2Route.FlightLevel <= 0)
                {
                    retval.IsValid = false;
                    retval.ValidationError = "Flightlevel for ALT2 route is 0 or lower";
                    retval.ValidationErrorCode = PPSExeCalculationInputDataValidationErrorCode.ALT2FlightlevelZeroOrLower;
                    return retval;
                }

                FlightLevelHigherThanMaxValidationResult validationResult = MFlightLevelCalculator.IsFlightlevelHigherThanMax(session, session.ALT2Route, SpecificRouteType.Alternate2, landingMass);
                if (validationResult.HigherThanMax)
                {
                    retval.IsValid = false;
                    retval.ValidationError = string.IsNullOrEmpty(validationResult.ErrorMessage) ? $"Flightlevel for ALT2 route is too high. Reduce to FL{validationResult.HighestValidFlightLevel} or below due to aircraft performance" : validationResult.ErrorMessage;
                    retval.ValidationErrorCode = PPSExeCalculationInputDataValidationErrorCode.ALT2FlightlevelTooHigh;
                    return retval;
                }
            }

            // Fails only when both conditions hold: the local flight is not valid and there is no
            // route to the destination. The message comes from ValidateLocalFlightMissingRoute.
            if (!session.IsLocalFlightValid 
                && session.RouteToDestination == null)
            {
                retval.IsValid = false;
                retval.ValidationError = session.ValidateLocalFlightMissingRoute();
                retval.ValidationErrorCode = PPSExeCalculationInputDataValidationErrorCode.LocalFlightMissingRoute;
                return retval;
            }

            return retval;
        }
    }
}
