// Client proxy of the MEL data service: the MEL items that are open on an aircraft now.
namespace SelnoTix.Foundation.ASWebServices.MelDataServiceReference
{
    using System.Runtime.Serialization;
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    [ServiceContract(Namespace = "http://selnotix.aswebservices/meldata")]
    public interface IMelDataService
    {
        [OperationContract]
        ActiveMelItemsResponse GetActiveMelItems(string tailNumber);
    }

    public class MelDataServiceClient : ClientBase<IMelDataService>, IMelDataService
    {
        public MelDataServiceClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public ActiveMelItemsResponse GetActiveMelItems(string tailNumber) => Channel.GetActiveMelItems(tailNumber);
    }

    [DataContract]
    public class ActiveMelItemsResponse
    {
        [DataMember] public MelItem[] Items { get; set; }
    }

    /// <summary>An open MEL item: its ATA chapter identifier and its text.</summary>
    [DataContract]
    public class MelItem
    {
        [DataMember] public string AtaIdentifier { get; set; }
        [DataMember] public string Description { get; set; }
    }
}
