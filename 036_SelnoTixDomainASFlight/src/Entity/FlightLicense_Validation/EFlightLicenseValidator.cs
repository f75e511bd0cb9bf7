/*
 * Checks a flight specification against the user's license before it is used. Missing or
 * incomplete data makes the check return false, while a real licensing breach throws
 * ASLicenseException. The aircraft, departure and destination airports are always checked. The
 * first and second alternates and the RCF airport are checked only when set.
 * EMultiLegFlightLogValidator runs the same checks and then also requires the license's
 * PriceModule flag.
 */
using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.Configurations.Exceptions;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASFlight.Entity.FlightLicense_Validation
{
    /// <summary>
    /// Flight Specification Licnese Validator
    /// </summary>
    public class EFlightLicenseValidator
    {
        private IMUserLicenseManager m_UserLicenseManager;

        public EFlightLicenseValidator()
        {
            // The license manager comes from the application's configured instance once, at
            // construction, and is reused for every validation.
            m_UserLicenseManager = ASConfiguration.EApplication.GenericInstance.GetUserLicenseManager();
        }

        public virtual bool ValidateFlightSpecification(EFlightSpecification flightSpec)
        {
            // A null spec, a spec without a user, or a spec reporting itself invalid ends the
            // check with false before any license lookup.
            if ((flightSpec == null) || (flightSpec.User == null) || (!flightSpec.IsValid))
                return false;

            var userLicense = UserLicenseManager.GetUserLicense(flightSpec.User, true);


            // An unlicensed user is an error rather than a false result, so callers must be ready
            // to catch ASLicenseException.
            if (userLicense == null)
                throw new ASLicenseException("User '" + flightSpec.User.UserName.UserName + "' is not a licensed user.");

            // Checks run in order and stop at the first false or exception, so later airports are
            // not examined once an earlier one fails.
            if (!validateAircraft(userLicense, flightSpec.Aircraft))
                return false;

            if (!validateAirport(userLicense, flightSpec.DepartureAirport))
                return false;

            if (!validateAirport(userLicense, flightSpec.DestinationAirport))
                return false;

            // Optional airports are skipped when null; a null departure or destination instead
            // reaches validateAirport and yields false.
            if ((flightSpec.ALT1 != null) && !validateAirport(userLicense, flightSpec.ALT1))
                return false;

            if ((flightSpec.ALT2 != null) && !validateAirport(userLicense, flightSpec.ALT2))
                return false;

            if ((flightSpec.RCFAirport != null) && !validateAirport(userLicense, flightSpec.RCFAirport))
                return false;

            return true;
        }

        protected virtual bool validateAircraft(IUserLicense license, IEAircraft aircraft)
        {
            if ((aircraft == null) || (aircraft.Type == null))
                return false;

            // For example, a license MaxAircraftWeight of 5000 with an aircraft type
            // MaxZeroFuelMass of 6000 throws; equal values pass.
            if (license.MaxAircraftWeight < aircraft.Type.MaxZeroFuelMass)
                throw new ASLicenseException("Aircraft type '" + aircraft.TailNumber + "' is not licensed for use with the PPS system.");

            return true;
        }

        protected virtual bool validateAirport(IUserLicense license, IAirport airport)
        {
            // An airport with no identifier, or an identifier rejected by
            // AirportIdentifierValidation, returns false instead of throwing.
            if ((airport == null) || (airport.Identifier == null) || (airport.Identifier == null) || (!IsValidAirportIdentifier(airport.Identifier)) || (string.IsNullOrEmpty(airport.Identifier)))
                return false;
            // AreaCodes is searched as a string for the identifier, so "EDDF" is accepted when
            // AreaCodes is "EDDF,EGLL". Empty AreaCodes rejects every airport.
            if (string.IsNullOrEmpty(license.AreaCodes) || (!license.AreaCodes.Contains(airport.Identifier)))
                throw new ASLicenseException("Airport '" + airport.Identifier + "' is within an unlicensed area for this user.");

            return true;
        }

        private bool IsValidAirportIdentifier(string airportIdentifier)
        {
            return AirportIdentifierValidation.IsAirportIdentifierValid(airportIdentifier);
        }

        public IMUserLicenseManager UserLicenseManager { get { return m_UserLicenseManager; } }
    }

    public class EMultiLegFlightLicenseValidator : EFlightLicenseValidator
    {
        public EMultiLegFlightLicenseValidator()
        {
        }

        public override bool ValidateFlightSpecification(EFlightSpecification flightSpec)
        {
            if (!base.ValidateFlightSpecification(flightSpec))
                return false;

            // The license is fetched again here because the base method does not return it; the
            // base call already guarantees spec and user are non-null.
            var userLicense = UserLicenseManager.GetUserLicense(flightSpec.User, true);

            if (userLicense == null)
                throw new ASLicenseException("User '" + flightSpec.User.UserName.UserName + "' is not a licensed user.");

            // The multi-leg path passes only when the license's PriceModule flag is set.
            if (!userLicense.PriceModule)
                throw new ASLicenseException("The MultiLeg calculation module is not licensed for use with this user.");

            return true;
        }
    }
}
