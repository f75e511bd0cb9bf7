/*
 * Send appends each call, under a lock, as a continuation of the last one. A call that throws is
 * caught inside its task and only the first exception is kept, so the chain keeps running. Flush
 * waits for the chain as it stood when Flush began, then clears the kept failure and rethrows it
 * wrapped in a CommunicationException.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;
using System.Threading.Tasks;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.TelemetryServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    /// <summary>
    /// Sends each tracked item to the telemetry service in the background, one after the other in
    /// the order tracked, so tracking never waits on the network. A user is sent as its user name
    /// and account name.
    /// </summary>
    public class TelemetryService : WebServiceClientOwner<TelemetryClient>, ITelemetryService
    {
        private readonly object m_Lock = new object();
        /// <summary>
        /// Starts as a completed task so the first queued call can run at once.
        /// </summary>
        private Task m_LastSend = Task.FromResult(0);
        private Exception m_Failure;

        public TelemetryService(TelemetryClient client) : base(client)
        {
        }

        internal bool IsFaulted => Client.State == CommunicationState.Faulted;

        public void TrackEvent(IUser user, string name) => TrackEvent(user, name, null);

        public void TrackEvent(IUser user, string name, Dictionary<string, string> parameters)
            => Send(c => c.TrackEvent(user?.UserNameString, user?.CurrentAccount?.Name, name, parameters));

        /// <summary>
        /// The exception is read inside the queued call, so a null exception fails there and is
        /// recorded for Flush instead of being thrown to the caller.
        /// </summary>
        public void TrackException(IUser user, Exception exception)
            => Send(c => c.TrackException(user?.UserNameString, user?.CurrentAccount?.Name, exception.GetType().FullName, exception.Message, exception.StackTrace));

        public void StartTimeSequence(Guid sequenceId, string name, IUser user)
            => Send(c => c.StartTimeSequence(sequenceId, name, user?.UserNameString));

        public void TrackTimeSequence(Guid sequenceId, string name, IUser user, DateTime dateTime)
            => Send(c => c.TrackTimeSequence(sequenceId, name, user?.UserNameString, dateTime));

        public void StopTimeSequence(Guid sequenceId) => Send(c => c.StopTimeSequence(sequenceId));

        public void Flush()
        {
            Task lastSend;
            lock (m_Lock)
                lastSend = m_LastSend;

            // Waits outside the lock, because each queued call takes the same lock to record its
            // failure; holding the lock here would deadlock.
            lastSend.Wait();

            Exception failure;
            lock (m_Lock)
            {
                failure = m_Failure;
                // Clearing means each failure is reported by one Flush only. A failure from a call
                // queued after the snapshot can also be picked up here if it lands before this
                // read.
                m_Failure = null;
            }

            if (failure != null)
                throw new CommunicationException("Telemetry could not be sent to " + Client.Endpoint.Address, failure);
        }

        private void Send(Action<TelemetryClient> call)
        {
            lock (m_Lock)
            {
                // TaskScheduler.Default runs the calls on the thread pool rather than on the
                // caller's scheduler. Because every exception is caught, no task in the chain
                // faults, and ContinueWith always goes on to the next call.
                m_LastSend = m_LastSend.ContinueWith(_ =>
                {
                    try
                    {
                        call(Client);
                    }
                    catch (Exception ex)
                    {
                        lock (m_Lock)
                            m_Failure = m_Failure ?? ex;
                    }
                }, TaskScheduler.Default);
            }
        }
    }
}
