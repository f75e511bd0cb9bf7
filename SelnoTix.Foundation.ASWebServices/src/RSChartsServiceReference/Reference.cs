// Client proxy of the route-specific charts service: wind/temperature, significant-weather and
// vertical cross-section charts along a recalculated route, as PDF.
namespace SelnoTix.Foundation.ASWebServices.RSChartsServiceReference
{
    using System;
    using System.Runtime.Serialization;
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    /// <summary>
    /// Sent by member name, not by number, so renaming or removing a member changes what the
    /// service receives, while reordering does not.
    /// </summary>
    [DataContract(Namespace = "http://selnotix.aswebservices/rscharts")]
    public enum eChartType
    {
        [EnumMember] ActualFLChart,
        [EnumMember] HighFLChart,
        [EnumMember] LowFLChart,
        [EnumMember] SWChart,
        [EnumMember] VerticalChart,
    }

    /// <summary>
    /// FlightLevel is text, and the validity times are non-nullable, so a missing one reads as
    /// DateTime.MinValue.
    /// </summary>
    [DataContract(Namespace = "http://selnotix.aswebservices/rscharts")]
    public class ProductMetadata
    {
        [DataMember] public string ID { get; set; }
        [DataMember] public string Title { get; set; }
        [DataMember] public string FlightLevel { get; set; }
        [DataMember] public DateTime ValidityStart { get; set; }
        [DataMember] public DateTime ValidityEnd { get; set; }
    }

    /// <summary>
    /// Success and Content belong to each item, so one reply can hold charts that were made and
    /// charts that were not.
    /// </summary>
    [DataContract(Namespace = "http://selnotix.aswebservices/rscharts")]
    public class OutputItem
    {
        [DataMember] public bool Success { get; set; }
        [DataMember] public byte[] Content { get; set; }
        [DataMember] public ProductMetadata ItemMetadata { get; set; }
    }

    /// <summary>
    /// The charts of a request in one PDF, with the metadata of each chart; Error instead when none
    /// could be made.
    /// </summary>
    [DataContract(Namespace = "http://selnotix.aswebservices/rscharts")]
    public class ChartSet
    {
        [DataMember] public ProductMetadata[] Metadata { get; set; }
        [DataMember] public byte[] Document { get; set; }
        [DataMember] public string Error { get; set; }
    }

    /// <summary>
    /// Both operations take the same arguments: credentials, account, the chart types wanted and
    /// the recalculated route as an XML string. One returns separate items, the other a single
    /// ChartSet.
    /// </summary>
    [ServiceContract(Namespace = "http://selnotix.aswebservices/rscharts")]
    public interface IRSCharts
    {
        /// <summary>
        /// recalcRouteXML travels as a string, so it is escaped inside the message, and this proxy
        /// does not check it as XML.
        /// </summary>
        [OperationContract] OutputItem[] GetSelectedChartItemList(string userName, string password, string accountId, eChartType[] charts, string recalcRouteXML);
        [OperationContract] ChartSet GetDefaultChartSet(string userName, string password, string accountId, eChartType[] charts, string recalcRouteXML);
    }

    /// <summary>
    /// Forwards both calls to Channel; the PDF bytes arrive whole in one reply, so the binding's
    /// size limits must allow them.
    /// </summary>
    public class RSChartsClient : ClientBase<IRSCharts>, IRSCharts
    {
        public RSChartsClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public OutputItem[] GetSelectedChartItemList(string userName, string password, string accountId, eChartType[] charts, string recalcRouteXML)
            => Channel.GetSelectedChartItemList(userName, password, accountId, charts, recalcRouteXML);
        public ChartSet GetDefaultChartSet(string userName, string password, string accountId, eChartType[] charts, string recalcRouteXML)
            => Channel.GetDefaultChartSet(userName, password, accountId, charts, recalcRouteXML);
    }
}
