using SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference;
using System.Collections.Generic;
using System.Linq;
using static System.Environment;


namespace SelnoTix.FlightPlanning.ViewModel
{
    public class NMValidationResult
    {
        private List<IFPSError> _validationErrors;
        private List<InputValidationError> _inputErrors;

        /// <summary>
        ///     Message containing the validation result information.
        /// </summary>
        public string ValidationMessage
        {
            get
            {
                // Counts as success when neither list holds an error; a null list counts as empty.
                if ((InputErrors == null || !InputErrors.Any()) && (ValidationErrors == null || !ValidationErrors.Any()))
                    return "FPL validation succeeded";

                // A ROUTE152 error takes over the whole message and is shown as its description
                // alone.
                var route152Error = GetValidationErrorsRoute152Object();
                if (route152Error != null)
                    return route152Error.Description;

                var message = "FPL validation failed" + NewLine;
                message += "ERRORS:";

                if (ValidationErrors != null)
                    foreach (var error in ValidationErrors)
                    {
                        // These two codes are left out of the listing; code matching is
                        // case-insensitive.
                        if (error.Code.ToUpperInvariant() == "ASNMSERVICEERRORSTACK" ||
                            error.Code.ToUpperInvariant() == "ASNMSERVICEERROREXCEPTION")
                            continue;
                        message = message + NewLine + error.Code + ": " + error.Description;
                    }

                if (InputErrors != null)
                    foreach (var error in InputErrors)
                    {
                        message = message + NewLine + error.Code + ": " + error.Description;
                    }

                return message;
            }
        }

        private bool DoesValidationErrorsContainRoute152Error()
        {
            return GetValidationErrorsRoute152Object() != null;
        }

        private IFPSError GetValidationErrorsRoute152Object()
        {
            if (ValidationErrors == null || !ValidationErrors.Any())
                return null;

            foreach (var error in ValidationErrors)
            {
                // Matches the code exactly apart from case, so "(r)route152" also matches.
                if(error.Code.ToUpperInvariant() == "(R)ROUTE152".ToUpperInvariant())
                {
                    return error;
                }
            }

            return null;
        }

        /// <summary>
        ///     Returns or sets the list of validation errors accordding to the validation response.
        /// </summary>
        public List<IFPSError> ValidationErrors
        {
            get
            {
                return _validationErrors;
            }
            set
            {
                _validationErrors = value;
            }
        }

        /// <summary>
        ///     Returns or sets the list of validation errors accordding to the validation response.
        /// </summary>
        public List<InputValidationError> InputErrors
        {
            get
            {
                return _inputErrors;
            }
            set
            {
                _inputErrors = value;
            }
        }

        /// <summary>
        ///     Returns or sets if the validation was successful.
        /// </summary>
        public bool IsValid
        {
            get
            {
                // Same success rule as ValidationMessage: neither list holds an error, a null list
                // counting as empty.
                var result = (ValidationErrors == null || !ValidationErrors.Any()) &&
                        (InputErrors == null || !InputErrors.Any());

                // A ROUTE152 error counts as valid even when other errors are present.
                if (DoesValidationErrorsContainRoute152Error()) return true;
                return result;
            }
        }

    }
}
