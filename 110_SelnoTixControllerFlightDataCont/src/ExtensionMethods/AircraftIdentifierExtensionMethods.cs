/*
 * Decides whether a user's license covers an aircraft by comparing the license's maximum aircraft
 * weight with the aircraft type's maximum zero fuel mass. When the user carries no license, it
 * asks a shared license manager for one.
 */
using ASInterfaces.UserInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces;
using System;

namespace SelnoTix.Controller.FlightDataController.ExtensionMethods
{
    public static class AircraftIdentifierExtensionMethods
    {
        /// <summary>
        /// Resolved once when the class is first used, then shared by every call.
        /// </summary>
        private static IMUserLicenseManager s_LicenseManager = ASConfiguration.EApplication.GenericInstance.GetUserLicenseManager();

        #region Public Methods

        public static Boolean IsLicensed(this IEAircraft aircraftIdentifier, ASInterfaces.UserInterfaces.IUser user)
        {
            if (aircraftIdentifier == null || user == null)
            {
                return false;
            }

            IUserLicense userLicense = user.UserLicense;
            if (userLicense == null)
            {
                userLicense = s_LicenseManager.GetUserLicense(user, true);
            }

            // An aircraft without a type counts as unlicensed, and equal values pass: a limit of
            // 60000 against a mass of 60000 is licensed.
            return aircraftIdentifier.Type != null && userLicense.MaxAircraftWeight >= aircraftIdentifier.Type.MaxZeroFuelMass;
        }
        #endregion
    }
}
