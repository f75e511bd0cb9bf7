/*
 * Checks an OpenUIRequest before it is used and throws at the first missing or empty field. Each
 * check dereferences only objects that earlier checks have already proved non-null, so the order
 * of the checks must be kept. ValidatorException carries the failure message and offers the three
 * usual exception constructors.
 */
namespace GarneRixUIWrapperService.Translators
{
    using System;
    using SelnoTix.UIWrapperService.DataContracts;

    /// <summary>
    /// Validates the input
    /// </summary>
    public static class Validator
    {
        /// <summary>
        /// Validate this
        /// </summary>
        /// <param name="req">The request</param>
        public static void Validate(this OpenUIRequest req)
        {
            // Validate is an extension method, so req.Validate() can run on a null reference, and
            // this check is what catches that case.
            if (req == null)
            {
                throw new ValidatorException("Missing Open UI request.");
            }

            if (req.FlightSpecification == null)
            {
                throw new TranslateException("Missing flight specification information in request.");
            }

            // A default Guid is rejected, so a request whose FlightSpecGuid was never set fails
            // here.
            if (req.FlightSpecification.FlightSpecGuid == Guid.Empty)
            {
                throw new ValidatorException("Gufi not specified proper.");
            }

            if (req.FlightSpecification.User == null)
            {
                throw new ValidatorException("User information is missing.");
            }

            // IsNullOrEmpty lets a whitespace-only value such as " " pass.
            if (string.IsNullOrEmpty(req.FlightSpecification.User.UserName) || string.IsNullOrEmpty(req.FlightSpecification.User.Password))
            {
                throw new ValidatorException("UserName or password is missing.");
            }

            // Only the presence of Times is checked, not the values inside it.
            if (req.Times == null)
            {
                throw new ValidatorException("Missing information about times.");
            }

            // ICAOCode is compared only to string.Empty, so a null ICAOCode passes this check.
            if (req.FlightSpecification.DepartureAirport == null || req.FlightSpecification.DepartureAirport.ICAOCode == string.Empty)
            {
                throw new ValidatorException("Missing ICAO code for departure.");
            }

            if (req.FlightSpecification.DestinationAirport == null || req.FlightSpecification.DestinationAirport.ICAOCode == string.Empty)
            {
                throw new ValidatorException("Missing ICAO code for destination.");
            }

            // Only Acft itself is checked, not its TailNumber, Type or Engine.
            if (req.FlightSpecification.Acft == null)
            {
                throw new ValidatorException("Missing aircraft information.");
            }
        }
    }

    /// <summary>
    /// Exception thrown if something is wrong in the validate process
    /// </summary>
    public class ValidatorException : Exception
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public ValidatorException()
        {
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="message">The message</param>
        public ValidatorException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="message">The message</param>
        /// <param name="inner">The inner exception</param>
        public ValidatorException(string message, Exception inner)
            : base(message, inner)
        {
        }
    }
}
