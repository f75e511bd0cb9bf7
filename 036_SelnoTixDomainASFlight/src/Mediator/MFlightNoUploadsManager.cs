/*
 * Returns the FlightNoUpload entries that match a flight specification, read through a CSV adapter
 * opened on the shared data folder of the user's current account.
 */
using System.Collections.Generic;
using System.Linq;

using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Entity.FlightNoUpload;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.FlightNoUploads;
using SelnoTix.Domain.ASFlight.Mediator.Adapters;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASMediator;
using ASInterfaces.ManagerInterfaces;

using ASConfiguration;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    public class MFlightNoUploadsManager : IMFlightNoUploadsManager
    {
        /// <summary>
        /// Opened once in the constructor and reused for every lookup.
        /// </summary>
        IMFlightNoUploadsAdapter adapter;

        EFlightNoUploadMatcher stdMatcher;

        public MFlightNoUploadsManager(IUser user)
        {
            this.adapter = this.getAdapter(user);
        }

        /// <summary>
        /// A null spec returns an empty list. Otherwise a new matcher is built from the adapter's
        /// entries on every call, and the spec is passed on as EFlightSpecification, or as null if
        /// it is another type.
        /// </summary>
        public IEnumerable<IEFlightNoUpload> GetFlightNoUploads(IEFlightSpecification flightSpec)
        {
            if (flightSpec == null)
            {
                return new List<IEFlightNoUpload>();
            }
            stdMatcher = new EFlightNoUploadMatcher(adapter.GetNoUploads());

            return stdMatcher.GetNoUploads(flightSpec as EFlightSpecification);
        }

        private IMFlightNoUploadsAdapter getAdapter(IUser user)
        {
            // We read from the Shared data folder.
            return new MFlightNoUploadsCSVAdapter(
                    EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(user.CurrentAccount).Name
                    , user);
        }


    }
}
