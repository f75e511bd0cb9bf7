/*
 * Finds the RAIM settings for the aircraft of a flight, on behalf of one user. The constructor
 * registers the manager with its owning repository, then builds a CSV adapter over a directory
 * resolved from the user's current account. This order matters because getAdapter reads User,
 * which base(user) has already set. GetRaimSettings reads every setting through that adapter and
 * returns the first one whose aircraft name matches. If none matches, it returns null.
 */
using SelnoTix.Domain.ASFlight.Entity.FlightRaimSettings;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.RaimPrediction;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Locator.Assets_Locators;
using SelnoTix.Domain.ASLocation.Location.Derived_Location_types;
using SelnoTix.Domain.ASMediator.Managers;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;
using System;


namespace SelnoTix.Domain.ASFlight.Mediator
{
    public class MRaimSettingsManager :
        MBaseUserManager<string, EAircraftRaimSettings>,
        IMRaimSettingsManager

    {
        #region Members

        private IMRaimSettingsAdapter adapter;

        #endregion

        #region Ctor

        internal MRaimSettingsManager(IUserSpecificManagersRepository owner, IUser user) :
            base(user)
        {
            // Registration happens before the adapter is built, so the manager is already
            // registered even if resolving the settings location throws.
            owner.RegisterManager(this);
            adapter = getAdapter();
        }

        #endregion

        #region Public

        public static IMRaimSettingsManager CreateManagerInstance(IUserSpecificManagersRepository owner)
        {
            return new MRaimSettingsManager(owner, owner.User);
        }

        public IEAircraftRaimSettings GetRaimSettings(IEFlightSpecification flightSpec)
        {
            var raimSettings = adapter.GetRaimSettings();

            foreach (EAircraftRaimSettings setting in raimSettings)
            {
                // Both names are lowercased before comparing, so a setting named "A320" matches an
                // aircraft named "a320". The first match in the order the adapter returns them
                // wins.
                if (setting.AircraftName.ToLower().Equals(flightSpec.Aircraft.Name.ToLower()))
                {
                    return setting;
                }
            }

            return null;
        }

        #endregion

        #region Private

        private IMRaimSettingsAdapter getAdapter()
        {
            var locator = new MRaimSettingsLocator();
            // The resolved location is cast to MDirectoryAddress, so any other location type fails
            // here with an InvalidCastException.
            var location = (MDirectoryAddress)locator.ResolveLocation(MRaimSettingsDefaultLocation.Create(User.CurrentAccount));
            return new MRaimSettingsCSVAdapter(location.Path);
        }

        #endregion
    }
}
