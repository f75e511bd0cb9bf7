using System;
using System.Collections.Generic;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface ITelemetryServiceFactory
    {
        ITelemetryService GetTelemetryService();
    }

    public interface ITelemetryService
    {
        void TrackEvent(IUser user, string name);
        void TrackEvent(IUser user, string name, Dictionary<string, string> parameters);
        void TrackException(IUser user, Exception exception);
        void StartTimeSequence(Guid sequenceId, string name, IUser user);
        void TrackTimeSequence(Guid sequenceId, string name, IUser user, DateTime dateTime);
        void StopTimeSequence(Guid sequenceId);

        /// <summary>
        /// Waits until every item tracked so far has reached the service; throws if one could not
        /// be sent.
        /// </summary>
        void Flush();
    }
}
