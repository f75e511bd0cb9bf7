/*
 * Returns the auto-upload entries that match a flight specification. The entries are read from a
 * CSV adapter rooted in the account's shared data directory, which is resolved once when the
 * manager is constructed.
 */
using System.Collections.Generic;
using System.Runtime.CompilerServices;

using ASConfiguration;

using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;

using SelnoTix.Utility.ASIoUtility;

using SelnoTix.Domain.ASFlight.Entity.FlightAutoUpload;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.FlightAutoUpload;

using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASMediator.Managers;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    public class MFlightAutoUploadManager : IMFlightAutoUploadManager
    {
        private IMFlightAutoUploadAdapter adapter;
        private EFlightAutoUploadMatcher matcher;

        public MFlightAutoUploadManager(IUser user)
        {
            adapter = getAdapter(user);
        }

        private IMFlightAutoUploadAdapter getAdapter(IUser user)
        {
            return new MFlightAutoUploadCSVAdapter(EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(user.CurrentAccount).Name, user);
        }
        public IEnumerable<IEFlightAutoUpload> GetFlightAutoUploads(IEFlightSpecification flightSpec)
        {
            // A null specification returns an empty list without reading the adapter.
            if (flightSpec == null) return new List<IEFlightAutoUpload>();
            // Each call rebuilds the matcher from a fresh adapter read; a specification that is
            // not an EFlightSpecification reaches the matcher as null.
            matcher = new EFlightAutoUploadMatcher(adapter.GetAutoUploads());
            return matcher.GetAutoUploads(flightSpec as EFlightSpecification);
        }
    }
}
