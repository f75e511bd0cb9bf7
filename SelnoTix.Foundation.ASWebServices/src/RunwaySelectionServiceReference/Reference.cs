// Client proxy of the runway selection service: for an aircraft at an airport and time, the
// runway to take off from or land on, or every runway for that use, each with its SIDs or STARs
// and whether they are not to be used.
namespace SelnoTix.Foundation.ASWebServices.RunwaySelectionServiceReference
{
    using System;
    using System.Runtime.Serialization;
    using System.ServiceModel;
    using System.ServiceModel.Channels;
    using SelnoTix.Foundation.ASWebServices.Interfaces;

    [ServiceContract(Namespace = "http://selnotix.aswebservices/runwayselection")]
    public interface IRunwaySelection
    {
        /// <summary>The runway to use, or null when the service names none.</summary>
        [OperationContract]
        RunwayInformation GetSelectedRunway(RunwaySelectionRequest request);

        [OperationContract]
        RunwayInformation[] RetrieveRunways(RunwaySelectionRequest request);
    }

    public class RunwaySelectionClient : ClientBase<IRunwaySelection>, IRunwaySelection
    {
        public RunwaySelectionClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public RunwayInformation GetSelectedRunway(RunwaySelectionRequest request) => Channel.GetSelectedRunway(request);

        public RunwayInformation[] RetrieveRunways(RunwaySelectionRequest request) => Channel.RetrieveRunways(request);
    }

    [DataContract]
    public class RunwaySelectionRequest
    {
        [DataMember] public string CustomerName { get; set; }
        [DataMember] public string UserName { get; set; }
        [DataMember] public string AircraftType { get; set; }
        [DataMember] public string TailNumber { get; set; }
        [DataMember] public string AirportIcao { get; set; }
        [DataMember] public DateTime Time { get; set; }
        [DataMember] public Guid Gufi { get; set; }
        [DataMember] public RunwayUsage Usage { get; set; }
    }

    [DataContract]
    public class RunwayInformation : IRunwayInformation
    {
        [DataMember] public string AirportIcaoIdentifier { get; set; }
        [DataMember] public string RunwayIdentifier { get; set; }
        [DataMember] public string RunwaySelectionReport { get; set; }
        [DataMember] public ProcedureInformation[] SidInfoList { get; set; }
        [DataMember] public ProcedureInformation[] StarInfoList { get; set; }
    }

    /// <summary>A SID or STAR of the runway, and whether it is not to be used.</summary>
    [DataContract]
    public class ProcedureInformation
    {
        [DataMember] public string Identifier { get; set; }
        [DataMember] public bool NoUse { get; set; }
    }
}
