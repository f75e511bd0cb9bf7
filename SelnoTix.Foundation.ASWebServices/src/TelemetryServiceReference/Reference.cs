// Client proxy of the telemetry service: usage events, exceptions and timed sequences.
namespace SelnoTix.Foundation.ASWebServices.TelemetryServiceReference
{
    using System;
    using System.Collections.Generic;
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    /// <summary>
    /// The contract namespace has to match the service's, or WCF will not match the messages to its
    /// operations.
    /// </summary>
    [ServiceContract(Namespace = "http://selnotix.aswebservices/telemetry")]
    public interface ITelemetry
    {
        /// <summary>
        /// Each operation is a default request-reply call, so even these void methods wait for the
        /// service's reply and surface its faults.
        /// </summary>
        [OperationContract] void TrackEvent(string userName, string accountName, string name, Dictionary<string, string> parameters);
        [OperationContract] void TrackException(string userName, string accountName, string exceptionType, string message, string stackTrace);
        [OperationContract] void StartTimeSequence(Guid sequenceId, string name, string userName);
        [OperationContract] void TrackTimeSequence(Guid sequenceId, string name, string userName, DateTime dateTime);
        /// <summary>
        /// StopTimeSequence gets only the Guid, so the id passed to Start and Track is what ties
        /// the three calls together.
        /// </summary>
        [OperationContract] void StopTimeSequence(Guid sequenceId);
    }

    /// <summary>
    /// Each method forwards unchanged to Channel, which ClientBase builds from the binding and
    /// address given to the constructor.
    /// </summary>
    public class TelemetryClient : ClientBase<ITelemetry>, ITelemetry
    {
        /// <summary>
        /// Binding and address come from the caller; this constructor does not read endpoint
        /// configuration.
        /// </summary>
        public TelemetryClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public void TrackEvent(string userName, string accountName, string name, Dictionary<string, string> parameters) => Channel.TrackEvent(userName, accountName, name, parameters);
        public void TrackException(string userName, string accountName, string exceptionType, string message, string stackTrace) => Channel.TrackException(userName, accountName, exceptionType, message, stackTrace);
        public void StartTimeSequence(Guid sequenceId, string name, string userName) => Channel.StartTimeSequence(sequenceId, name, userName);
        public void TrackTimeSequence(Guid sequenceId, string name, string userName, DateTime dateTime) => Channel.TrackTimeSequence(sequenceId, name, userName, dateTime);
        public void StopTimeSequence(Guid sequenceId) => Channel.StopTimeSequence(sequenceId);
    }
}
