/*
 * Resolves ATC callsigns for flights from callsign data that is loaded per account. The
 * constructor finds the account's data directory and builds an adapter over it. A matcher built
 * from the adapter's entries answers lookups by callsign specification. The StdMatcher property
 * reuses its matcher until the adapter reports changed data, while GetATCCallsigns always rebuilds
 * the matcher first. GetATCCallsign chooses between the flight number, the existing callsign and a
 * replacement found by the matcher.
 */
namespace SelnoTix.Domain.ASFlight.Mediator
{
    using SelnoTix.Domain.ASFlight.Entity.FlightATCCallsign;
    using SelnoTix.Domain.ASFlight.Mediator.Adapters.ATCCallsign;
    using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
    using global::ASInterfaces.ManagerInterfaces;
    using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
    using global::ASInterfaces.UserInterfaces;
    using SelnoTix.Domain.ASLocation;
    using SelnoTix.Domain.ASLocation.Locator;
    using SelnoTix.Domain.ASMediator;
    using SelnoTix.Domain.ASMediator.Managers;
    using SelnoTix.Utility.ASErrorHandling;
    using LumenWorks.Framework.IO.Csv;
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;

    public class MATCCallsignManager : MBaseUserManager<string, EATCCallsign>, global::ASInterfaces.ManagerInterfaces.IMATCCallsignManager
    {
        /// <summary>
        /// Set once in the constructor; it supplies the callsign entries and the changed-data flag
        /// that StdMatcher checks.
        /// </summary>
        private IMATCCallsignAdapter adapter;
        /// <summary>
        /// Null until first use; read it through StdMatcher so it is built or refreshed when
        /// needed.
        /// </summary>
        private EATCCallsignMatcher m_StdMatcher;
        private global::ASInterfaces.ManagerInterfaces.IAirportManager airportManagerInstance;

        internal MATCCallsignManager(IUserSpecificManagersRepository owner, global::ASInterfaces.UserInterfaces.IUser user)
            : base(user)
        {
            // The adapter must exist before StdMatcher is read, because the matcher is built from
            // its entries.
            this.adapter = this.getAdapter();
            this.airportManagerInstance = SelnoTix.Domain.Airport.AirportManager.GetInstance(DateTime.UtcNow, user);
        }

        public static MATCCallsignManager CreateManagerInstance(IUserSpecificManagersRepository owner)
        {
            return new MATCCallsignManager(owner, owner.User);
        }

        protected EATCCallsignMatcher StdMatcher
        {
            get
            {
                // Rebuilt when missing or when the adapter flags changed callsign data, so lookups
                // do not run on stale entries.
                if (this.m_StdMatcher == null || this.adapter.IsATCCallsignDataChanged)
                {
                    this.m_StdMatcher = new EATCCallsignMatcher(this.adapter.GetATCCallsigns());
                }

                return this.m_StdMatcher;
            }
        }

        public IEnumerable<IEATCCallsign> GetATCCallsigns(ATCCallSignSpecification atcCallSignSpecification)
        {
            // A null specification gives an empty list and the matcher is not called.
            if (atcCallSignSpecification == null)
                return new List<IEATCCallsign>();

            // Rebuilding here makes this call use the adapter's current data even when the changed
            // flag is not set.
            this.m_StdMatcher = new EATCCallsignMatcher(this.adapter.GetATCCallsigns());
            return this.StdMatcher.GetATCCallsigns(atcCallSignSpecification);
        }

        public string GetATCCallsign(ATCCallSignSpecification atcCallSignSpecification, bool changeCallsign = true)
        {
            string changedATCCallsign = "";
            if (atcCallSignSpecification != null)
            {
                // With changeCallsign true, the flight number is the starting value. With false,
                // the existing callsign is kept unless it is empty; for example, ATCCallSign ""
                // and changeCallsign false give FLTNumber.
                if (string.IsNullOrEmpty(atcCallSignSpecification.ATCCallSign) | changeCallsign)
                {
                    changedATCCallsign = atcCallSignSpecification.FLTNumber;
                }
                else
                {
                    changedATCCallsign = atcCallSignSpecification.ATCCallSign;
                }

                // The matcher's replacement for the flight number overrides the starting value
                // only when it is non-empty; otherwise the flight number stays.
                if (changeCallsign)
                {
                    string replacedATCCallsign = EATCCallsignMatcher.ReplaceATCCallsign(this.StdMatcher.GetATCCallsigns(atcCallSignSpecification), atcCallSignSpecification.FLTNumber);
                    if (!string.IsNullOrEmpty(replacedATCCallsign))
                    {
                        changedATCCallsign = replacedATCCallsign;
                    }
                }
            }

            // A null specification yields the empty string.
            return changedATCCallsign;
        }

        public bool IsATCCallsignsEmpty(ATCCallSignSpecification atcCallSignSpecification)
        {
            // Count() enumerates every matching entry, and any match makes the result false.
            if(this.StdMatcher.GetATCCallsigns(atcCallSignSpecification).Count() > 0)
            {
                return false;
            }
            else
            {
                return true;
            }
        }

        private IMATCCallsignAdapter getAdapter()
        {
            // The user's current account resolves to a directory address, and the CSV adapter is
            // built on its path; the casts assume the locator returns these types.
            MDirectoryAddress aTCCallsignPath = (MDirectoryAddress)((MLocator)new MATCCallsignLocator()).ResolveLocation(MATCCallsignDefaultLocation.Create(this.User.CurrentAccount));
            return new MATCCallsignCSVAdapter(aTCCallsignPath.Path, this.User);
        }
    }
}
