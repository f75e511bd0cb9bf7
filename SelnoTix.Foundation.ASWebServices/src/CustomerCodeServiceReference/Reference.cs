// Client proxy of the customer code (licence) service: the price list codes a PPS account holds.
namespace SelnoTix.Foundation.ASWebServices.CustomerCodeServiceReference
{
    using System.Runtime.Serialization;
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    [DataContract(Namespace = "http://selnotix.aswebservices/customercode")]
    public class CustomerCode
    {
        [DataMember] public int PriceListID { get; set; }
        [DataMember] public string AreaCode { get; set; }
        /// <summary>
        /// DataMember takes the property name as the element name, so PPSRoule is matched exactly
        /// as spelled; changing its spelling would leave it 0 on every reply.
        /// </summary>
        [DataMember] public int PPSRoule { get; set; }
        [DataMember] public int MaxWeight { get; set; }
    }

    [DataContract(Namespace = "http://selnotix.aswebservices/customercode")]
    public class CustomerCodes
    {
        [DataMember] public int CustomerID { get; set; }
        [DataMember] public string TreeLetterCode { get; set; }
        /// <summary>
        /// Items is null, not an empty array, when the reply carries no Items element, so check it
        /// before looping.
        /// </summary>
        [DataMember] public CustomerCode[] Items { get; set; }
    }

    [ServiceContract(Namespace = "http://selnotix.aswebservices/customercode")]
    public interface ICustomerCode
    {
        [OperationContract] CustomerCodes GetCustomerCodes(string ppsName);
    }

    public class CustomerCodeClient : ClientBase<ICustomerCode>, ICustomerCode
    {
        public CustomerCodeClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        /// <summary>
        /// Sends ppsName exactly as given; it is not trimmed or checked here, and the reply comes
        /// back unchanged from Channel.
        /// </summary>
        public CustomerCodes GetCustomerCodes(string ppsName) => Channel.GetCustomerCodes(ppsName);
    }
}
