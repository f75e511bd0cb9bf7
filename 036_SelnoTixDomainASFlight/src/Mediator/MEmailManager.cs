/*
 * Serves a user's email entries from a CSV adapter whose directory comes from resolving the
 * account's default email location through the email locator. Each lookup reads the adapter again,
 * builds a fresh matcher and returns the entries that match the flight specification; GetEmail
 * narrows this to the first match or null.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;

using ASConfiguration;


using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;

using SelnoTix.Utility.ASIoUtility;

using SelnoTix.Domain.ASFlight.Entity.Email;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.Email;

using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.ASMediator.Managers;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    /// <summary>
    /// The matcher field is replaced on every lookup, so it only holds the matcher from the latest
    /// call, and concurrent calls on one instance share it.
    /// </summary>
    public class MEmailManager : MBaseUserManager<String, EEmail>, IMEmailManager
    {
        private IMEmailAdapter adapter;
        private EEmailMatcher stdMatcher;

        public MEmailManager(IUser user) : base(user)
        {
            adapter = getAdapter();
        }
        public static MEmailManager CreateManagerInstance(SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository.IUserSpecificManagersRepository owner)
        {
            return new MEmailManager(owner.User);
        }

        public static MEmailManager CreateManagerInstance(IUser user)
        {
            return new MEmailManager(user);
        }
        public IEnumerable<IEEmail> GetEmails(IEFlightSpecification flightSpec)
        {
            // A null specification returns an empty list without touching the adapter; GetEmail
            // has no such guard.
            if (flightSpec == null) return new List<IEEmail>();
            stdMatcher = new EEmailMatcher( adapter.GetEmails() );
            // The `as` cast gives null for any specification that is not an EFlightSpecification,
            // and that null is what the matcher receives.
            return stdMatcher.GetEmails(flightSpec as EFlightSpecification);
        }

        public IEEmail GetEmail(IEFlightSpecification flightSpec)
        {
            stdMatcher = new EEmailMatcher(adapter.GetEmails());
            var emails = stdMatcher.GetEmails(flightSpec as EFlightSpecification).ToList();
            if (!emails.Any()) return null;
            return emails.FirstOrDefault();
        }

        private IMEmailAdapter getAdapter()
        {
            var emailLocation = MEmailDefaultLocation.Create(User.CurrentAccount);
            // The explicit casts throw InvalidCastException if the locator is not an MLocator or
            // the resolved location is not a directory address.
            var email = (MDirectoryAddress)((MLocator) MEmailLocator.Instance).ResolveLocation(emailLocation);
            return new MEmailCSVAdapter(email.Path, User);
        }
    }
}
