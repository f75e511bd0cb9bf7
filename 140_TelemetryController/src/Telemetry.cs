namespace TelemetryController
{
    using SelnoTix.Foundation.ASWebServices.Interfaces;
    using SelnoTix.Foundation.ASWebServices.WebServiceFactory;
    using SelnoTix.Utility.ASErrorHandling;
    using global::ASInterfaces.UserInterfaces;
    using System;
    using System.Collections.Generic;
    using Unity;

    /// <summary>
    /// Telemetry controller.
    /// </summary>
    public class Telemetry
    {
        private static readonly ASLog Log = ASLogManager.Instance.GetLogger(typeof(Telemetry));

        /// <summary>
        /// Attempts to resolve the telemetry service safely.
        /// </summary>
        /// <returns>Telemetry service or null when unavailable.</returns>
        private static ITelemetryService GetService()
        {
            try
            {
                // IsRegistered is checked first so an unconfigured container returns null instead
                // of throwing from Resolve, letting telemetry be optional.
                if (WebServiceFactoryContainer.WebServiceFactories.IsRegistered<ITelemetryServiceFactory>())
                {
                    var serviceFactory = WebServiceFactoryContainer.WebServiceFactories.Resolve<ITelemetryServiceFactory>();
                    // The service is resolved on every call and not cached, so a factory
                    // registered after startup is picked up by the next call.
                    return serviceFactory.GetTelemetryService();
                }
            }
            catch (Exception)
            {
                // Failures while resolving the factory or creating the service are swallowed
                // without logging, so callers see the same result as "no service" and log nothing
                // for it.
                return null;
            }

            return null;
        }

        /// <summary>
        /// Tracks an event.
        /// </summary>
        /// <param name="user">The user to associate with the event.</param>
        /// <param name="name">The name of the event for tracking.</param>
        public static void Track(IUser user, string name)
        {
            try
            {
                // A missing service is a silent no-op: nothing is logged, unlike a failure inside
                // the service call below.
                var service = GetService();
                if (service == null)
                {
                    return;
                }

                service.TrackEvent(user, name);
            }
            catch (Exception exception)
            {
                // Any exception from the service is logged as a warning and never rethrown, so
                // tracking can't break the caller.
                Log.Warning("Telemetry unavailable.", exception);
            }
        }

        /// <summary>
        /// Tracks an event with parameters.
        /// </summary>
        /// <param name="user">The user to associate with the event.</param>
        /// <param name="name">The name of the event for tracking.</param>
        /// <param name="parameters">The event parameters.</param>
        public static void Track(IUser user, string name, Dictionary<string, string> parameters)
        {
            try
            {
                var service = GetService();
                if (service == null)
                {
                    return;
                }

                // The parameters dictionary is handed on as is; a null dictionary is not checked
                // here and is left to the service.
                service.TrackEvent(user, name, parameters);
            }
            catch (Exception exception)
            {
                Log.Warning("Telemetry unavailable.", exception);
            }
        }

        /// <summary>
        /// Starts a time sequence.
        /// </summary>
        /// <param name="sequenceId">The guid of the time sequence.</param>
        /// <param name="name">The name of the time sequence.</param>
        /// <param name="user">The user to associate with the time sequence.</param>
        public static void StartTimeSequence(Guid sequenceId, string name, IUser user)
        {
            try
            {
                var service = GetService();
                if (service == null)
                {
                    return;
                }

                // A time sequence is keyed by sequenceId; the same Guid must be passed to
                // TrackTimeSequence and StopTimeSequence to address it.
                service.StartTimeSequence(sequenceId, name, user);
            }
            catch (Exception exception)
            {
                Log.Warning("Telemetry unavailable.", exception);
            }
        }

        /// <summary>
        /// Tracks a frame tick in a time sequence.
        /// </summary>
        /// <param name="sequenceId">The guid of the time sequence.</param>
        /// <param name="name">The name of the tick.</param>
        /// <param name="user">The user to associate with the tick.</param>
        /// <param name="dateTime">The date time of the tick.</param>
        public static void TrackTimeSequence(Guid sequenceId, string name, IUser user, DateTime dateTime)
        {
            try
            {
                var service = GetService();
                if (service == null)
                {
                    return;
                }

                // The tick time comes from the caller, not from the clock here, so callers control
                // which time source and kind are recorded.
                service.TrackTimeSequence(sequenceId, name, user, dateTime);
            }
            catch (Exception exception)
            {
                Log.Warning("Telemetry unavailable.", exception);
            }
        }

        /// <summary>
        /// Stops a time sequence.
        /// </summary>
        /// <param name="sequenceId">The guid of the time sequence.</param>
        public static void StopTimeSequence(Guid sequenceId)
        {
            try
            {
                var service = GetService();
                if (service == null)
                {
                    return;
                }

                // Only the Guid is sent when stopping; the name and user given at start are not
                // repeated.
                service.StopTimeSequence(sequenceId);
            }
            catch (Exception exception)
            {
                Log.Warning("Telemetry unavailable.", exception);
            }
        }
    }
}
